using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Viewmodels;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Dokumentenmanagement.Views
{
    public partial class SelectAttachmentsWnd : Window
    {

        private SelectAttachmentsWnd.OnDocumentSelectCompleted DocumentSelectCompleted { get; set; }

        public SelectAttachmentsWnd(
          List<DokumenteVM> docs,
          SelectAttachmentsWnd.OnDocumentSelectCompleted selectCompleted)
        {
            this.InitializeComponent();
            this.DocumentSelectCompleted = selectCompleted;
            this.Show(docs);
        }

        private void Show(List<DokumenteVM> docs)
        {
            List<SelectAttachmentsWnd.GUIElem> guiElemList = new List<SelectAttachmentsWnd.GUIElem>();
            List<Hauptkategorien> hauptkategorien = new List<Hauptkategorien>();
            List<Unterkategorien> unterkategorien = new List<Unterkategorien>();
            using (DokumentenmanagementEntities management = new DokumentenmanagementEntities())
            {
                hauptkategorien = management.Hauptkategorien.Where<Hauptkategorien>((Expression<Func<Hauptkategorien, bool>>)(c => c.NurTextErlaubt == false)).OrderBy<Hauptkategorien, string>((Expression<Func<Hauptkategorien, string>>)(c => c.Bezeichnung)).ToList<Hauptkategorien>();
                unterkategorien = management.Unterkategorien.OrderBy<Unterkategorien, string>((Expression<Func<Unterkategorien, string>>)(c => c.Bezeichnung)).ToList<Unterkategorien>();
            }
            docs.ForEach((Action<DokumenteVM>)(c =>
            {
                guiElemList.Add(new SelectAttachmentsWnd.GUIElem(hauptkategorien)
                {
                    Document = c,
                    Unterkategorien = unterkategorien
                });
            }));
            this.lstDokumente.ItemsSource = (object)guiElemList;
        }

        private void Uebernehmen_Click(object sender, RoutedEventArgs e)
        {
            List<DokumenteVM> result = new List<DokumenteVM>();
            List<SelectAttachmentsWnd.GUIElem> itemsSource = this.lstDokumente.ItemsSource as List<SelectAttachmentsWnd.GUIElem>;
            if (itemsSource.Where<SelectAttachmentsWnd.GUIElem>((Func<SelectAttachmentsWnd.GUIElem, bool>)(c => c.Uebernehmen && c.Hauptkategorie == null)).Count<SelectAttachmentsWnd.GUIElem>() > 0)
            {
                Dokumentenmanagement.Utils.Message.Instance.ShowMsg("Bitte wählen Sie für alle zu übernehmenden Dokumente eine Hauptkategorie aus.", "Achtung");
            }
            else
            {
                itemsSource.Where<SelectAttachmentsWnd.GUIElem>((Func<SelectAttachmentsWnd.GUIElem, bool>)(c => c.Uebernehmen)).ToList<SelectAttachmentsWnd.GUIElem>().ForEach((Action<SelectAttachmentsWnd.GUIElem>)(c => result.Add(c.Document)));
                SelectAttachmentsWnd.OnDocumentSelectCompleted selectCompleted = this.DocumentSelectCompleted;
                if (selectCompleted != null)
                    selectCompleted(result);
                this.Close();
            }
        }



        public delegate void OnDocumentSelectCompleted(List<DokumenteVM> docs);

        private class GUIElem : INotifyPropertyChanged
        {
            public bool Uebernehmen { get; set; } = true;

            public ObservableCollection<Hauptkategorien> AlleHauptkategorien { get; set; } = new ObservableCollection<Hauptkategorien>();

            public List<Unterkategorien> Unterkategorien { get; set; } = new List<Unterkategorien>();

            public ObservableCollection<Unterkategorien> AlleUnterkategorien { get; set; } = new ObservableCollection<Unterkategorien>();

            public GUIElem(List<Hauptkategorien> hauptkategorien)
            {
                hauptkategorien.ForEach((Action<Hauptkategorien>)(c => this.AlleHauptkategorien.Add(c)));
            }

            public DokumenteVM Document { get; set; }

            public string Beschreibung
            {
                get => this.Document.Bezeichnung;
                set => this.Document.Bezeichnung = value;
            }

            private Hauptkategorien pHauptkategorie { get; set; }

            public Hauptkategorien Hauptkategorie
            {
                get => this.pHauptkategorie;
                set
                {
                    if (this.pHauptkategorie == value)
                        return;
                    this.pHauptkategorie = value;
                    if (this.pHauptkategorie != null)
                        this.Document.HauptkategorieGUID = this.pHauptkategorie.HauptkategorieGUID;
                    else
                        this.Document.HauptkategorieGUID = "";
                    this.AlleUnterkategorien.Clear();
                    this.Unterkategorie = null;
                    this.OnPropertyChanged("Unterkategorie");
                    if (this.pHauptkategorie != null)
                        this.Unterkategorien.Where<Unterkategorien>((Func<Unterkategorien, bool>)(c => c.HauptkategorieGUID == this.pHauptkategorie.HauptkategorieGUID)).ToList<Unterkategorien>().ForEach((Action<Unterkategorien>)(c => this.AlleUnterkategorien.Add(c)));
                    this.OnPropertyChanged("AlleUnterkategorien");
                }
            }

            private Unterkategorien pUnterkategorie { get; set; }

            public Unterkategorien Unterkategorie
            {
                get => this.pUnterkategorie;
                set
                {
                    this.pUnterkategorie = value;
                    if (this.pUnterkategorie != null)
                        this.Document.UnterkategorieGUID = this.pUnterkategorie.UnterkategorieGUID;
                    else
                        this.Document.UnterkategorieGUID = "";
                }
            }

            public event PropertyChangedEventHandler PropertyChanged;

            public void OnPropertyChanged([CallerMemberName] string propertyName = null)
            {
                PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if (propertyChanged == null)
                    return;
                propertyChanged((object)this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

}
