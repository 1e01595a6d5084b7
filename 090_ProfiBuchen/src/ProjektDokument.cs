/*
 * Bindable holder for one document's date, Sachbearbeiter and archive GUID. Each setter stores its
 * value and raises PropertyChanged with that property's name, so bound views refresh. The
 * constructor assigns through the setters, and while no handler is attached the ?. call skips the
 * event.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace ProfiBuchen
{
    internal class ProjektDokument : INotifyPropertyChanged
    {
        #region Properties

        private DateTime _datum;

        public DateTime Datum
        {
            get { return _datum; }
            set
            {
                _datum = value;
                // The name is passed explicitly, which overrides CallerMemberName, so renaming the
                // property also requires changing this string.
                OnPropertyChanged("Datum");
            }
        }

        private string _sachbearb;

        public string Sachbearbeiter
        {
            get { return _sachbearb; }
            set
            {
                _sachbearb = value;
                OnPropertyChanged("Sachbearbeiter");
            }
        }

        private string _archivGuid;

        public string ArchivDMSGUID
        {
            get { return _archivGuid; }
            set
            {
                _archivGuid = value;
                OnPropertyChanged("ArchivDMSGUID");
            }
        }

        #endregion Properties

        #region Constructor

        public ProjektDokument(DateTime datum, string sachbearbeiter, string archivDMSGUID)
        {
            Datum = datum;
            Sachbearbeiter = sachbearbeiter;
            ArchivDMSGUID = archivDMSGUID;
        }

        #endregion Constructor

        #region Methods

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            try
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            }
            catch (Exception ex)
            {
                // A subscriber's exception is shown in a Windows Forms error box with the caption
                // "OnPropertyChanged" instead of propagating to the setter.
                MessageBox.Show(ex.Message, nameof(OnPropertyChanged), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion Methods
    }
}
