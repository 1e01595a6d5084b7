/*
 * Creates or edits a subcategory record, which belongs to a main category chosen in
 * cmbHauptkategorie and may carry a PNG icon. The constructor loads or creates the entity, binds
 * it to grdMain, and fills the combo box with main categories of the same template kind. If the
 * subcategory's folders already hold documents, the list shrinks to parents with the same
 * text-only setting. Speichern_Click checks the name, the parent and uniqueness within that
 * parent, then reads the icon. In one context it moves the subcategory's folders to a new parent
 * if the parent changed, calls KategorieDA.SaveUnterkategorie, and commits with SaveChanges before
 * running the callback and closing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using Microsoft.Win32;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaktionslogik für NeueUnterkategorie.xaml
    /// </summary>
    public partial class NeueUnterkategorie : Window
    {
        private SpeichernCallback Callback { get; set; }

        private Unterkategorien Displayed { get; set; }

        public NeueUnterkategorie()
        {
            InitializeComponent();
        }

        /// <summary>
        /// An unterkategorieID of 0 means create. A nonzero hauptkategorieID is used as the
        /// preselected parent only when the entity's own parent is not found in the list.
        /// </summary>
        public NeueUnterkategorie(SpeichernCallback callback, long unterkategorieID, long hauptkategorieID, bool vorlagenBearbeitung)
        {
            InitializeComponent();

            this.Callback = callback;

            this.Title = (vorlagenBearbeitung ? "Vorlagen-Unterkategorie" : "Unterkategorie") + " " + (unterkategorieID == 0 ? "hinzufügen" : "bearbeiten");
            this.lblTitle.Content = vorlagenBearbeitung ? "Vorlagen-Unterkategorie" : "Unterkategorie";

            // One context covers the load and the folder and document queries, so
            // Displayed.Hauptkategorie is read while that context is still open.
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                if (unterkategorieID == 0)
                {
                    this.Displayed = new Unterkategorien() { IstVorlage = vorlagenBearbeitung };
                }
                else
                {
                    this.Displayed = context.Unterkategorien.Where(c => c.ID == unterkategorieID).FirstOrDefault();
                }

                if (this.Displayed == null)
                {
                    throw new ArgumentException(String.Format("Die Unterkategorie mit der ID {0} wurde nicht in der Datenbank gefunden.", unterkategorieID), "unterkategorieID");
                }

                this.grdMain.DataContext = this.Displayed;

                List<Hauptkategorien> hauptkategorien = KategorieDA.LoadHauptkategorien(this.Displayed.IstVorlage);

                // The folder GUIDs are computed for every entity but only used for an existing
                // subcategory.
                List<string> unterkategorieVerzeichnisGUIDs = context.Verzeichnisse.Where(c => c.UnterkategorieGUID == Displayed.UnterkategorieGUID).Select(c => c.VerzeichnisGUID).ToList();
                if (this.Displayed.ID != 0)
                {
                    // Once any folder of this subcategory holds documents, only parents whose
                    // NurTextErlaubt matches the current parent are offered. For example, a
                    // current parent set to true yields only parents set to true.
                    if (context.VerzeichnisseDokumente.Any(c => unterkategorieVerzeichnisGUIDs.Contains(c.VerzeichnisGUID)))
                    {
                        hauptkategorien = hauptkategorien.Where(c => c.NurTextErlaubt == this.Displayed.Hauptkategorie.NurTextErlaubt).ToList();
                    }
                }

                this.cmbHauptkategorie.ItemsSource = hauptkategorien;
                // If the current parent is missing from the filtered list, nothing is selected
                // here.
                this.cmbHauptkategorie.SelectedItem = hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == Displayed.HauptkategorieGUID);

                // This fallback applies only when the match by GUID failed, such as for a new
                // subcategory opened from a chosen main category.
                if (hauptkategorieID != 0 && this.cmbHauptkategorie.SelectedItem == null)
                {
                    this.cmbHauptkategorie.SelectedItem = hauptkategorien.FirstOrDefault(c => c.ID == hauptkategorieID);
                }
            }
        }

        private void Speichern_Click(object sender, RoutedEventArgs e)
        {
            if (String.IsNullOrWhiteSpace(Displayed.Bezeichnung))
            {
                Message.Instance.ShowMsg("Die Bezeichnung ist ein Pflichtfeld.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }

            Hauptkategorien hauptkategorie = this.cmbHauptkategorie.SelectedItem as Hauptkategorien;
            if (hauptkategorie == null)
            {
                Message.Instance.ShowMsg("Bitte wählen Sie eine Hauptkategorie aus.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }

            // The parent is copied onto the entity first because the uniqueness check below is
            // scoped to the parent.
            this.Displayed.HauptkategorieGUID = hauptkategorie.HauptkategorieGUID;
            this.Displayed.Bezeichnung = this.Displayed.Bezeichnung.Trim();

            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                // This comparison runs inside the database query, so case handling follows the
                // database's string comparison. "Rechnungen" under one parent does not clash with
                // "Rechnungen" under another.
                if (context.Unterkategorien.Any(c => c.ID != Displayed.ID && c.HauptkategorieGUID == Displayed.HauptkategorieGUID && c.Bezeichnung == Displayed.Bezeichnung))
                {
                    Message.Instance.ShowMsg("Die Bezeichnung \"" + this.Displayed.Bezeichnung + "\" wurde bereits für eine andere Unterkategorie der Hauptkategorie \"" + hauptkategorie.Bezeichnung + "\" vergeben.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                    return;
                }
            }

            if (!String.IsNullOrEmpty(this.txtPath.Text))
            {
                this.Displayed.Icon = File.ReadAllBytes(this.txtPath.Text);
            }

            // The stored row is read in a separate context so its old HauptkategorieGUID can be
            // compared with the edited one.
            Unterkategorien refBefore = null;
            if (this.Displayed.ID != 0)
            {
                using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
                {
                    refBefore = context.Unterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == this.Displayed.UnterkategorieGUID);
                }
            }

            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                // When the parent changes, every folder of this subcategory takes the new
                // HauptkategorieGUID. This happens in the same context as the save, so the
                // SaveChanges below commits both together.
                if (refBefore != null && refBefore.HauptkategorieGUID != this.Displayed.HauptkategorieGUID)
                {
                    context.Verzeichnisse.Where(c => c.UnterkategorieGUID == this.Displayed.UnterkategorieGUID).ToList().ForEach(c => c.HauptkategorieGUID = this.Displayed.HauptkategorieGUID);
                }

                KategorieDA.SaveUnterkategorie(context, this.Displayed);

                context.SaveChanges();
            }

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
