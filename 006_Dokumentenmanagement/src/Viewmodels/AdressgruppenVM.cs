/*
 * Wraps an Adressgruppen database entity so the UI can bind to it. Every property except
 * IstSelektiert reads and writes straight through to the wrapped entity. A setter raises a change
 * notification only when the new value differs from the stored one. The constructor rejects a null
 * entity, so the properties can use it without checks, and Model returns that same instance so the
 * caller can save it.
 */
using System;
using Telerik.Windows.Controls;
using Dokumentenmanagement.DB;

namespace Dokumentenmanagement.Viewmodels
{
    class AdressgruppenVM : ViewModelBase
    {
        #region Konstanten

        /// <summary>
        /// These strings match the names that the setters below pass to OnPropertyChanged, so
        /// renaming a property means updating both places.
        /// </summary>
        public const string AdressgruppeGUIDPropertyName = "AdressgruppeGUID";
        public const string AuftraegeAnzeigenPropertyName = "AuftraegeAnzeigen";
        public const string BezeichnungPluralPropertyName = "BezeichnungPlural";
        public const string BezeichnungPropertyName = "Bezeichnung";
        public const string CodexIDPropertyName = "CodexID";
        public const string IDPropertyName = "ID";
        public const string IstSelektiertPropertyName = "IstSelektiert";
        public const string VorlagenAnzeigenPropertyName = "VorlagenAnzeigen";

        #endregion

        #region Members

        /// <summary>
        /// The selection state is kept only in the view model and is never written to the entity,
        /// so it is lost once this wrapper is discarded.
        /// </summary>
        private bool _IstSelektiert;
        /// <summary>
        /// Set once in the constructor and never null afterwards. It is the same object returned by
        /// Model, so edits made through either one affect the same entity.
        /// </summary>
        private Adressgruppen _model;

        #endregion

        #region Konstruktoren

        public AdressgruppenVM(Adressgruppen model)
        {
            // Rejecting null here is what lets every property getter and setter use _model without
            // a null check.
            if (model == null)
            {
                throw new ArgumentNullException("model");
            }

            _model = model;
        }

        #endregion

        #region Eigenschaften

        public string AdressgruppeGUID
        {
            get
            {
                return _model.AdressgruppeGUID;
            }    
            set
            {
                // Comparing first avoids a redundant notification. For example, assigning the same
                // GUID string twice raises PropertyChanged only on the first assignment, because
                // string equality compares contents.
                if (value == _model.AdressgruppeGUID)
                    return;
                
                _model.AdressgruppeGUID = value;
                this.OnPropertyChanged("AdressgruppeGUID");
            }
        }

        public bool AuftraegeAnzeigen
        {
            get
            {
                return _model.AuftraegeAnzeigen;
            }    
            set
            {
                // The same compare, assign and notify pattern is used by every entity-backed
                // setter below.
                if (value == _model.AuftraegeAnzeigen)
                    return;
                
                _model.AuftraegeAnzeigen = value;
                this.OnPropertyChanged("AuftraegeAnzeigen");
            }
        }

        public string Bezeichnung
        {
            get
            {
                return _model.Bezeichnung;
            }    
            set
            {
                if (value == _model.Bezeichnung)
                    return;
                
                _model.Bezeichnung = value;
                this.OnPropertyChanged("Bezeichnung");
            }
        }

        public string BezeichnungPlural
        {
            get
            {
                return _model.BezeichnungPlural;
            }    
            set
            {
                if (value == _model.BezeichnungPlural)
                    return;
                
                _model.BezeichnungPlural = value;
                this.OnPropertyChanged("BezeichnungPlural");
            }
        }

        public string CodexID
        {
            get
            {
                return _model.CodexID;
            }    
            set
            {
                if (value == _model.CodexID)
                    return;
                
                _model.CodexID = value;
                this.OnPropertyChanged("CodexID");
            }
        }

        public long ID
        {
            get
            {
                return _model.ID;
            }    
            set
            {
                if (value == _model.ID)
                    return;
                
                _model.ID = value;
                this.OnPropertyChanged("ID");
            }
        }

        /// <summary>
        /// Unlike the other properties, this one reads and writes only the local field, not the
        /// entity.
        /// </summary>
        public bool IstSelektiert
        {
            get
            {
                return _IstSelektiert;
            }
            set
            {
                if (value == _IstSelektiert)
                    return;
                
                _IstSelektiert = value;
                this.OnPropertyChanged("IstSelektiert");
            }
        }

        /// <summary>
        /// Read-only, so the wrapped entity can be read out but never swapped for another one.
        /// </summary>
        public Adressgruppen Model
        {
            get
            {
                return _model;
            }
        }

        public bool VorlagenAnzeigen
        {
            get
            {
                return _model.VorlagenAnzeigen;
            }    
            set
            {
                if (value == _model.VorlagenAnzeigen)
                    return;
                
                _model.VorlagenAnzeigen = value;
                this.OnPropertyChanged("VorlagenAnzeigen");
            }
        }

        #endregion
    }
}
