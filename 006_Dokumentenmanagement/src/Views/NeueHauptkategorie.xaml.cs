/*
 * Creates or edits a main category record, either a normal one or a template, together with its
 * address-group assignments and an optional PNG icon. The constructor either builds a new entity
 * (ID 0) or loads the stored one, then binds it to grdMain so form edits write straight into it.
 * It also fills lstAdressgruppen with view models whose selection reflects the entity's groups
 * plus an optional preselected GUID. Speichern_Click checks the name, its uniqueness and the
 * text-only rule, reads the icon file, and passes the entity and the selected GUIDs to
 * KategorieDA.SaveHauptkategorie. It then runs the callback and closes the window. Each database
 * step opens its own short-lived context.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using Dokumentenmanagement.Viewmodels;
using Microsoft.Win32;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaktionslogik für NeueHauptkategorie.xaml
    /// </summary>
    public partial class NeueHauptkategorie : Window
    {
        /// <summary>
        /// Runs after a successful save so the caller can refresh; only the parameterized
        /// constructor assigns it.
        /// </summary>
        private SpeichernCallback Callback { get; set; }

        /// <summary>
        /// The bound entity that the form edits in place and that the save passes to
        /// KategorieDA.SaveHauptkategorie.
        /// </summary>
        private Hauptkategorien Displayed { get; set; }

        public NeueHauptkategorie()
        {
            InitializeComponent();
        }

        /// <summary>
        /// An ID of 0 means create. A non-empty adressgruppeGUID is preselected alongside the
        /// record's own groups. vorlagenBearbeitung switches the labels and hides the text-only
        /// option.
        /// </summary>
        public NeueHauptkategorie(SpeichernCallback callback, long hauptkategorieID, string adressgruppeGUID, bool vorlagenBearbeitung)
        {
            InitializeComponent();
            this.Callback = callback;

            this.Title = (vorlagenBearbeitung ? "Vorlagen-Hauptkategorie" : "Hauptkategorie") + " " + (hauptkategorieID == 0 ? "hinzufügen" : "bearbeiten");
            this.lblTitle.Content = vorlagenBearbeitung ? "Vorlagen-Hauptkategorie" : "Hauptkategorie";

            // A new entity takes IstVorlage from the argument, while a loaded one keeps its stored
            // flag, and the address-group filter below follows that flag.
            if (hauptkategorieID == 0)
            {
                this.Displayed = new Hauptkategorien()
                {
                    IstVorlage = vorlagenBearbeitung
                };
            }
            else
            {
                using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
                {
                    this.Displayed = context.Hauptkategorien.Where(c => c.ID == hauptkategorieID).FirstOrDefault();
                }
            }

            // This can only happen for a nonzero ID with no matching row, so the window never
            // opens without an entity.
            if (this.Displayed == null)
            {
                throw new ArgumentException(String.Format("Die Hauptkategorie mit der ID {0} wurde nicht in der Datenbank gefunden.", hauptkategorieID), "hauptkategorieID");
            }

            this.lblNurTextErlaubt.Visibility = vorlagenBearbeitung ? Visibility.Collapsed : Visibility.Visible;
            this.chkNurTextErlaubt.Visibility = vorlagenBearbeitung ? Visibility.Collapsed : Visibility.Visible;

            this.grdMain.DataContext = this.Displayed;

            List<Adressgruppen> adressgruppen;

            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                adressgruppen = context.Adressgruppen.ToList();
            }

            // Template categories only offer address groups flagged VorlagenAnzeigen, so groups
            // assigned earlier but not flagged are not listed.
            if (this.Displayed.IstVorlage)
            {
                adressgruppen = adressgruppen.Where(c => c.VorlagenAnzeigen).ToList();
            }

            List<string> adressgruppenGUIDs = this.Displayed.Adressgruppen.Select(c => c.AdressgruppeGUID).ToList();

            // For example, with existing groups {A} and adressgruppeGUID "B", both A and B start
            // selected; passing "A" adds no duplicate.
            if (!String.IsNullOrEmpty(adressgruppeGUID) && !adressgruppenGUIDs.Contains(adressgruppeGUID))
            {
                adressgruppenGUIDs.Add(adressgruppeGUID);
            }

            ObservableCollection<AdressgruppenVM> vms = new ObservableCollection<AdressgruppenVM>(adressgruppen.Select(c => new AdressgruppenVM(c)
            {
                IstSelektiert = adressgruppenGUIDs.Contains(c.AdressgruppeGUID)
            }));

            this.lstAdressgruppen.ItemsSource = vms;
        }

        private void Speichern_Click(object sender, RoutedEventArgs e)
        {
            // Whitespace-only names are rejected before trimming, so the trimmed name is never
            // empty.
            if (String.IsNullOrWhiteSpace(Displayed.Bezeichnung))
            {
                Message.Instance.ShowMsg("Die Bezeichnung ist ein Pflichtfeld.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }

            this.Displayed.Bezeichnung = this.Displayed.Bezeichnung.Trim();

            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                // Loads all main categories and compares them in memory without regard to case,
                // counting only records of the same IstVorlage kind and excluding this record.
                // Typing "verträge" clashes with an existing "Verträge", but a template may reuse
                // a normal category's name.
                if (context.Hauptkategorien.ToList().Where(c => c.IstVorlage == this.Displayed.IstVorlage).Any(c => c.ID != this.Displayed.ID && String.Equals(c.Bezeichnung, this.Displayed.Bezeichnung, StringComparison.OrdinalIgnoreCase)))
                {
                    Message.Instance.ShowMsg("Die Bezeichnung \"" + this.Displayed.Bezeichnung + "\" wurde bereits für eine andere " + (this.Displayed.IstVorlage ? "Vorlagen-" : "") + "Hauptkategorie vergeben.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                    return;
                }
            }

            // For an existing record, NurTextErlaubt may only change while none of the category's
            // folders has an entry in VerzeichnisseDokumente. The stored value is compared against
            // the edited one.
            if (this.Displayed.ID != 0)
            {
                using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
                {
                    Hauptkategorien hauptkategorie = context.Hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == Displayed.HauptkategorieGUID);

                    if (hauptkategorie != null && hauptkategorie.NurTextErlaubt != this.Displayed.NurTextErlaubt)
                    {
                        List<string> hauptkategorieVerzeichnisGUIDs = context.Verzeichnisse.Where(c => c.HauptkategorieGUID == this.Displayed.HauptkategorieGUID).Select(c => c.VerzeichnisGUID).ToList();
                        if (context.VerzeichnisseDokumente.Any(c => hauptkategorieVerzeichnisGUIDs.Contains(c.VerzeichnisGUID)))
                        {
                            Message.Instance.ShowMsg("Die Eigenschaft \"Nur Text ohne Dokument erlaubt\" kann nicht mehr geändert werden, weil bereits Dokumente oder Texte der Kategorie zugewiesen wurden.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                            return;
                        }
                    }
                }
            }

            // An empty path keeps the current icon. Otherwise the chosen file is read in full at
            // save time and replaces it.
            if (!String.IsNullOrEmpty(this.txtPath.Text))
            {
                this.Displayed.Icon = File.ReadAllBytes(this.txtPath.Text);
            }

            // The selection comes from the IstSelektiert flags of the view models built in the
            // constructor.
            List<string> adressgruppenGUIDs = ((ObservableCollection<AdressgruppenVM>)this.lstAdressgruppen.ItemsSource).Where(c => c.IstSelektiert).Select(c => c.AdressgruppeGUID).ToList();

            KategorieDA.SaveHauptkategorie(this.Displayed, adressgruppenGUIDs);

            // The callback runs before Close, while the window still exists.
            this.Callback();

            this.Close();
        }

        private void Abbrechen_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Cancelling the dialog clears the path, so any earlier choice is dropped and the stored
        /// icon stays.
        /// </summary>
        private void SelectIcon_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog fileDialog = new OpenFileDialog();
            fileDialog.Filter = "Bilder (*.png)|*.png";
            fileDialog.FilterIndex = 1;
            fileDialog.Multiselect = false;
            if (fileDialog.ShowDialog() == true)
            {
                this.txtPath.Text = fileDialog.FileName;
            }
            else
            {
                this.txtPath.Text = "";
            }
        }

        public delegate void SpeichernCallback();
    }
}
