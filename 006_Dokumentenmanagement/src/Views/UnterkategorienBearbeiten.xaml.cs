/*
 * Lets the user list, create, edit, delete and reorder the subcategories of the main category
 * chosen in a combo box. A flag passed to the constructor chooses between ordinary and template
 * categories. On load the combo box is filled, and the list is re-read into a fresh
 * ObservableCollection on every selection change and after a deletion. Creating and editing open a
 * NeueUnterkategorie window that is handed ReadEntries. Entries flagged internal cannot be edited
 * or deleted. Moving an entry up or down changes its position in the collection and then saves the
 * new 1-based Reihenfolge of each entry whose position changed.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Utils;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaktionslogik für UnterkategorienBearbeiten.xaml
    /// </summary>
    public partial class UnterkategorienBearbeiten : UserControl
    {
        /// <summary>
        /// Optional host window; it is null when the caller passes none.
        /// </summary>
        private Window Eltern { get; set; }
        /// <summary>
        /// Decides whether ordinary or template categories are shown. It is passed to every load
        /// call and to each NeueUnterkategorie window.
        /// </summary>
        private bool VorlagenBearbeitung { get; set; }

        /// <summary>
        /// Null while nothing is selected in the combo box.
        /// </summary>
        private Hauptkategorien SelektierteHauptkategorie
        {
            get { return cmbHauptkategorien.SelectedItem as Hauptkategorien; }
        }

        public UnterkategorienBearbeiten(bool vorlagenBearbeitung, Window parent = null)
        {
            InitializeComponent();

            Eltern = parent;
            VorlagenBearbeitung = vorlagenBearbeitung;

            lblTitle.Content = vorlagenBearbeitung ? "Vorlagen-Unterkategorien" : "Unterkategorien";
            // Loading is deferred until the Loaded event instead of running in the constructor.
            Loaded += UnterkategorienBearbeiten_Loaded;
        }

        private void UnterkategorienBearbeiten_Loaded(object sender, RoutedEventArgs e)
        {
            // Only the items are assigned here; no selection is made, so the first ReadEntries
            // call may run with no main category selected.
            var hks = Utils.KategorieDA.LoadHauptkategorien(VorlagenBearbeitung);
            cmbHauptkategorien.ItemsSource = hks;

            ReadEntries();
        }

        private void ReadEntries()
        {
            // With no main category selected, null is passed as the GUID, and KategorieDA decides
            // what that returns.
            var uks = Utils.KategorieDA.LoadUnterkategorien(VorlagenBearbeitung, SelektierteHauptkategorie?.HauptkategorieGUID);
            // The list must be an ObservableCollection because ReihenfolgeAendern casts
            // ItemsSource back to this type and moves items inside it.
            lstUnterkategorien.ItemsSource = new System.Collections.ObjectModel.ObservableCollection<Unterkategorien>(uks);
        }

        private void Neu_Click(object sender, RoutedEventArgs e)
        {
            // Uses 0 when no main category is selected.
            var hkid = SelektierteHauptkategorie == null ? 0 : SelektierteHauptkategorie.ID;
            // Here the second argument is 0 and the main category ID is filled in; Bearbeiten does
            // the opposite, passing the subcategory ID and 0 for the main category.
            var uk = new NeueUnterkategorie(ReadEntries, 0, hkid, VorlagenBearbeitung);
            uk.Show();
        }

        private void Loeschen_Click(object sender, RoutedEventArgs e)
        {
            var kategorie = lstUnterkategorien.SelectedItem as Unterkategorien;
            if (kategorie == null)
                Message.Instance.ShowMsg("Bitte wählen Sie zuerst eine Kategorie zum Löschen.", "Achtung");
            else
            {
                // Only an explicit true blocks deletion.
                if (kategorie.IstIntern == true)
                {
                    Message.Instance.ShowMsg("Diese Kategorie ist eine Velvelor-interne Kategorie und kann deshalb nicht gelöscht werden.", "Achtung");
                }
                else
                {
                    using (var context = new DokumentenmanagementEntities())
                    {
                        // Deletion is checked in two steps: first the GUIDs of all directories
                        // belonging to this subcategory are collected, then any document link to
                        // one of them cancels the deletion before the confirmation prompt appears.
                        var unterkategorieVerzeichnisGUIDs = context.Verzeichnisse.Where(v => v.UnterkategorieGUID == kategorie.UnterkategorieGUID).Select(v => v.VerzeichnisGUID).ToList();
                        if (context.VerzeichnisseDokumente.Any(d => unterkategorieVerzeichnisGUIDs.Contains(d.VerzeichnisGUID)))
                        {
                            Message.Instance.ShowMsg("Dieser Kategorie wurden bereits Dokumente oder Texte zugewiesen und kann deshalb nicht gelöscht werden.", "Achtung");
                            return;
                        }

                        // The prompt defaults to No, and any answer other than Yes cancels.
                        if (Message.Instance.ShowMsg("Möchten Sie wirklich die Unterkategorie \"" + kategorie.Bezeichnung + "\" löschen?", "Frage",
                                       Interfaces.MsgButton.YesNo, Interfaces.MsgImage.Question, Interfaces.MsgResult.No) != Interfaces.MsgResult.Yes)
                            return;

                        // The entity is fetched again by ID because the list item did not come
                        // from this freshly created context.
                        context.Unterkategorien.Remove(context.Unterkategorien.Where(u => u.ID == kategorie.ID).FirstOrDefault());

                        context.SaveChanges();
                    }

                    // The list is refreshed only after the context has been disposed.
                    ReadEntries();
                }
            }
        }

        private void Bearbeiten_Click(object sender, RoutedEventArgs e)
        {
            Bearbeiten();
        }

        private void lstUnterkategorien_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            Bearbeiten();
        }

        private void Bearbeiten()
        {
            var kategorie = lstUnterkategorien.SelectedItem as Unterkategorien;
            if (kategorie == null)
                Message.Instance.ShowMsg("Bitte wählen Sie zuerst eine Kategorie zum Bearbeiten.", "Achtung");
            else
            {
                if (kategorie.IstIntern == true)
                {
                    Message.Instance.ShowMsg("Diese Kategorie ist eine Velvelor-interne Kategorie und kann deshalb nicht verändert werden.", "Achtung");
                }
                else
                { 
                    var uk = new NeueUnterkategorie(ReadEntries, kategorie.ID, 0, VorlagenBearbeitung);
                    // Shown modally, so this method waits until the edit window closes.
                    uk.ShowDialog();
                }
            }
        }

        private void cmbHauptkategorien_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            ReadEntries();
        }

        #region Reihenfolge ändern

        private void Auf_Click(object sender, RoutedEventArgs e)
        {
            ReihenfolgeAendern(true);
        }

        private void Ab_Click(object sender, RoutedEventArgs e)
        {
            ReihenfolgeAendern(false);
        }

        private void ReihenfolgeAendern(bool auf)
        {
            if (SelektierteHauptkategorie == null)
                Message.Instance.ShowMsg("Bitte wählen Sie zuerst die Hauptkategorie aus.", "Achtung");
            else
            {
                var kat = lstUnterkategorien.SelectedItem as Unterkategorien;
                if (kat == null)
                    Message.Instance.ShowMsg("Keine Unterkategorie selektiert.", "Achtung");
                else
                {
                    // This cast relies on ReadEntries having assigned an ObservableCollection.
                    var uks = lstUnterkategorien.ItemsSource as System.Collections.ObjectModel.ObservableCollection<Unterkategorien>;
                    var idx = uks.IndexOf(kat);
                    // For example, an item at index 2 moves to index 1 when moving up and to index
                    // 3 when moving down.
                    var neuIdx = auf ? idx - 1 : idx + 1;
                    // Moving the first item up or the last item down gives an index outside the
                    // list, so nothing happens.
                    if (neuIdx >= 0 && neuIdx < uks.Count)
                    {
                        uks.RemoveAt(idx);
                        uks.Insert(neuIdx, kat);
                        // Removing the item from the collection clears its selection, so it is
                        // selected again here.
                        lstUnterkategorien.SelectedItem = kat;

                        // Reihenfolge neu speichern
                        for (int i = 0; i < uks.Count; i++)
                        {
                            var uk = uks[i];
                            // Positions are 1-based, and only entries whose stored value differs
                            // are saved. For example, if a list of four is numbered 1 to 4 and the
                            // items at indexes 1 and 2 swap places, only those two are written
                            // back, as 2 and 3.
                            if (uk.Reihenfolge != i + 1)
                            {
                                uk.Reihenfolge = i + 1;
                                KategorieDA.SaveUnterkategorie(uk);
                            }
                        }
                    }
                }
            }
        }

        #endregion
    }
}
