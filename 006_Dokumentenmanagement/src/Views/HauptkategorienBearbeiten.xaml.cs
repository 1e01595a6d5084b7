/*
 * Lets the user list, create, edit, delete and reorder the main categories of one address group,
 * in either template mode or normal mode. On load, the address groups fill the combo box, and the
 * group whose CodexID matches the constructor argument is selected. ReadEntries reloads the
 * category list whenever the selection changes and is handed to NeueHauptkategorie as a callback.
 * Deletion checks several conditions against the database before removing a category. Reordering
 * moves the item in the bound collection and then writes the new positions for the selected group.
 */
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Dokumentenmanagement.Views
{
    public partial class HauptkategorienBearbeiten : UserControl
    {
        private Window Eltern { get; set; }
        private string InitialAdressgruppeCodexID { get; set; }
        private bool VorlagenBearbeitung { get; set; }

        /// <summary>
        /// Null when nothing is selected; callers either check for this or pass a null GUID on.
        /// </summary>
        private DB.Adressgruppen SelektierteAdressgruppe => cmbAdressgruppen.SelectedItem as DB.Adressgruppen;

        public HauptkategorienBearbeiten(string adressgruppeCodexID, bool vorlagenBearbeitung, Window parent = null)
        {
            InitializeComponent();
            Eltern = parent;
            InitialAdressgruppeCodexID = adressgruppeCodexID;
            VorlagenBearbeitung = vorlagenBearbeitung;
            lblTitle.Content = vorlagenBearbeitung ? "Vorlagen-Hauptkategorien" : "Hauptkategorien";
            Loaded += HauptkategorienBearbeiten_Loaded;
        }

        private void HauptkategorienBearbeiten_Loaded(object sender, RoutedEventArgs e)
        {
            List<DB.Adressgruppen> adressgruppen;
            // The context lives only for this query; the groups are materialized with ToList
            // first, so the template-mode filter on VorlagenAnzeigen runs in memory.
            using (var db = new Dokumentenmanagement.DB.DokumentenmanagementEntities())
            {
                adressgruppen = db.Adressgruppen.OrderBy(c => c.Bezeichnung).ToList();
            }
            if (VorlagenBearbeitung)
                adressgruppen = adressgruppen.Where(c => c.VorlagenAnzeigen).ToList();
            cmbAdressgruppen.ItemsSource = adressgruppen;
            // FirstOrDefault yields null when no group has the given CodexID, which leaves the
            // combo box without a selection.
            cmbAdressgruppen.SelectedItem = adressgruppen.FirstOrDefault(c => c.CodexID == InitialAdressgruppeCodexID);
        }

        /// <summary>
        /// Uses the current mode and selected group (null GUID when none) and wraps the result in
        /// an ObservableCollection. ReihenfolgeAendern casts ItemsSource to exactly this type and
        /// moves items inside it, so the list updates without a reload.
        /// </summary>
        private void ReadEntries()
        {
            List<DB.Hauptkategorien> haupt = KategorieDA.LoadHauptkategorien(VorlagenBearbeitung, SelektierteAdressgruppe?.AdressgruppeGUID);
            ObservableCollection<DB.Hauptkategorien> hauptKategoriesObservable = new ObservableCollection<DB.Hauptkategorien>(haupt);
            lstHauptkategorien.ItemsSource = hauptKategoriesObservable;
        }

        private void Neu_Click(object sender, RoutedEventArgs e)
        {
            // Without a selected group an empty GUID string is passed, and the ID argument is 0,
            // where Bearbeiten passes the selected category's ID.
            string adressgruppeGuid = SelektierteAdressgruppe == null ? "" : SelektierteAdressgruppe.AdressgruppeGUID;
            var unterkat = new NeueHauptkategorie(ReadEntries, 0, adressgruppeGuid, VorlagenBearbeitung);
            unterkat.ShowDialog();
        }
        private void Loeschen_Click(object sender, RoutedEventArgs e)
        {
            DB.Hauptkategorien kategorie = lstHauptkategorien.SelectedItem as DB.Hauptkategorien;
            if (kategorie == null)
            {
                Message.Instance.ShowMsg("Bitte wählen Sie zuerst eine Kategorie zum Löschen.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }
            // The checks run in order: selection, internal flag, subcategories, assigned
            // documents, then confirmation. The first one that fails shows a message and returns
            // with nothing deleted.
            if (kategorie.IstIntern)
            {
                Message.Instance.ShowMsg("Diese Kategorie ist eine Velvelor-interne Kategorie und kann deshalb nicht gelöscht werden.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }

            using (var db = new Dokumentenmanagement.DB.DokumentenmanagementEntities())
            {
                if (db.Unterkategorien.Any(c => c.HauptkategorieGUID == kategorie.HauptkategorieGUID))
                {
                    Message.Instance.ShowMsg("Diese Kategorie enthält Unterkategorien. Bitte löschen Sie diese zuerst.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                    return;
                }
                // Documents are linked through directories, so the category's directory GUIDs are
                // collected first and any link row pointing at one of them blocks the delete. With
                // no directories the list is empty and the check passes.
                List<string> hauptkategorieVerzeichnisGUIDs = db.Verzeichnisse.Where(c => c.HauptkategorieGUID == kategorie.HauptkategorieGUID).Select(c => c.VerzeichnisGUID).ToList();
                if (db.VerzeichnisseDokumente.Any(c => hauptkategorieVerzeichnisGUIDs.Contains(c.VerzeichnisGUID)))
                {
                    Message.Instance.ShowMsg("Dieser Kategorie wurden bereits Dokumente oder Texte zugewiesen und kann deshalb nicht gelöscht werden.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                    return;
                }
                if (Message.Instance.ShowMsg($"Möchten Sie wirklich die Hauptkategorie \"{kategorie.Bezeichnung}\" löschen?", 
                    "Frage", MsgButton.YesNo, MsgImage.Question, MsgResult.No) != MsgResult.Yes)
                    return;
                // Remove needs an entity tracked by this context, so the row is fetched again by
                // ID instead of passing the list's object.
                db.Hauptkategorien.Remove(db.Hauptkategorien.Where(c => c.ID == kategorie.ID).FirstOrDefault());
                db.SaveChanges();
            }
            // Runs after the context is disposed, so the deleted category disappears from the
            // list.
            ReadEntries();
        }

        private void Bearbeiten_Click(object sender, RoutedEventArgs e)
        {
            Bearbeiten();
        }

        private void lstHauptkategorien_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            Bearbeiten();
        }

        /// <summary>
        /// Shared by the button and the double-click; internal categories are rejected here just as
        /// in deletion, and an empty group GUID is passed together with the category's ID.
        /// </summary>
        private void Bearbeiten()
        {
            DB.Hauptkategorien kategorie = lstHauptkategorien.SelectedItem as DB.Hauptkategorien;
            if (kategorie == null)
            {
                Message.Instance.ShowMsg("Bitte wählen Sie zuerst eine Kategorie zum Bearbeiten.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }
            if (kategorie.IstIntern)
            {
                Message.Instance.ShowMsg("Diese Kategorie ist eine Velvelor-interne Kategorie und kann deshalb nicht verändert werden.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }
            var unterkat = new NeueHauptkategorie(ReadEntries, kategorie.ID, "", VorlagenBearbeitung);
            unterkat.ShowDialog();
        }
        private void cmbAdressgruppen_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            ReadEntries();
        }

        private void Auf_Click(object sender, RoutedEventArgs e)
        {
            ReihenfolgeAendern(true);
        }
        private void Ab_Click(object sender, RoutedEventArgs e)
        {
            ReihenfolgeAendern(false);
        }

        /// <summary>
        /// Moves the selected category one place up (auf true) or down, then rewrites the order of
        /// every listed category for the selected group. With three items, moving index 1 up gives
        /// ziel 0, so the item is removed at 1 and inserted at 0. Moving the last item down gives
        /// ziel 3, which equals Count, so nothing changes.
        /// </summary>
        private void ReihenfolgeAendern(bool auf)
        {
            if (SelektierteAdressgruppe == null)
            {
                Message.Instance.ShowMsg("Bitte wählen Sie zuerst die Adressgruppe aus.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }
            DB.Hauptkategorien liste = lstHauptkategorien.SelectedItem as DB.Hauptkategorien;
            if (liste == null)
            {
                Message.Instance.ShowMsg("Keine Kategorie selektiert.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return;
            }
            ObservableCollection<DB.Hauptkategorien> listenColl = (ObservableCollection<DB.Hauptkategorien>) lstHauptkategorien.ItemsSource;
            int active = listenColl.IndexOf(liste);
            int ziel = auf ? active - 1 : active + 1;
            if (ziel < 0 || ziel >= listenColl.Count)
                return;

            listenColl.RemoveAt(active);
            listenColl.Insert(ziel, liste);
            // Removing the item from the collection clears its selection, so it is selected again
            // to let repeated clicks keep moving it.
            lstHauptkategorien.SelectedItem = liste;
            
            using (var db = new Dokumentenmanagement.DB.DokumentenmanagementEntities())
            {
                // Positions are stored 1-based in list order, so three items get 1, 2 and 3. A
                // category without a link row for this group gets one created with its position,
                // and all changes are saved with a single SaveChanges.
                for (int i = 0; i < listenColl.Count; i++)
                {
                    DB.Hauptkategorien hk = listenColl[i];
                    DB.AdressgruppenHauptkategorien agHk = db.AdressgruppenHauptkategorien.FirstOrDefault(c => c.AdressgruppeGUID == SelektierteAdressgruppe.AdressgruppeGUID && c.HauptkategorieGUID == hk.HauptkategorieGUID);
                    if (agHk == null)
                    {
                        agHk = new DB.AdressgruppenHauptkategorien();
                        agHk.AdressgruppeGUID = SelektierteAdressgruppe.AdressgruppeGUID;
                        agHk.HauptkategorieGUID = hk.HauptkategorieGUID;
                        agHk.Reihenfolge = i + 1;
                        db.AdressgruppenHauptkategorien.Add(agHk);
                    }
                    if (agHk.Reihenfolge != (i + 1))
                        agHk.Reihenfolge = i + 1;
                }
                db.SaveChanges();
            }
        }
    }
}
