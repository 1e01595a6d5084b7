using Dokumentenmanagement.Utils;
using System;
using System.Collections;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Viewmodels;
using Microsoft.VisualBasic;
using Telerik.Windows.Controls;

namespace Dokumentenmanagement.Views
{
    public partial class OrdnerAuswaehlen : UserControl
    {

        private OrdnerAuswaehlenVM VM
        { 
            get => (OrdnerAuswaehlenVM)this.DataContext;
        }

        public OrdnerAuswaehlen()
        {
            this.InitializeComponent();
        }

        private void Evt_btnAbbrechen_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                VM.SelektierterOrdner = null;
                VM.CloseDialog(new bool?(false));
            }
            catch (System.Exception ex)
            {
                Dokumentenmanagement.Utils.Message.Instance.ShowErr(ex);
            }
        }

        private void Evt_btnNeu_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string neuerOrdnerBez = Microsoft.VisualBasic.Interaction.InputBox("Ordner-Bezeichnung:", "Ordner erstellen", "Neuer Ordner", -1, -1);
                neuerOrdnerBez = Dokumentenmanagement.Utils.VerzeichnisDA.CorrectOrdnerBez(neuerOrdnerBez);
                if (string.IsNullOrEmpty(neuerOrdnerBez))
                    return;
                ICollection<Verzeichnisse> ordnerCollection;
                if (VM.SelektierterOrdner != null)
                    ordnerCollection = VM.SelektierterOrdner.UnterVerzeichnisse;
                else
                    ordnerCollection = VM.Ordner;
                Verzeichnisse ordner = ordnerCollection.FirstOrDefault<Verzeichnisse>((Func<Verzeichnisse, bool>)(c => string.Equals(c.OrdnerBezeichnung, neuerOrdnerBez, StringComparison.OrdinalIgnoreCase)));
                if (ordner != null)
                {
                    Dokumentenmanagement.Utils.Message.Instance.ShowMsg(string.Format("Der Ordner mit der Bezeichnung '{0}' existiert bereits.", (object)neuerOrdnerBez), "Achtung");
                }
                else
                {
                    ordner = new Verzeichnisse()
                    {
                        OrdnerBezeichnung = neuerOrdnerBez,
                        ElternVerzeichnis = VM.SelektierterOrdner
                    };
                    ordnerCollection.Add(ordner);
                    List<Verzeichnisse> sortiert = ordnerCollection.OrderByDescending<Verzeichnisse, DateTime?>(c => c.OrdnerDatum).ThenBy<Verzeichnisse, string>(c => c.OrdnerBezeichnung).ToList<Verzeichnisse>();
                    ordnerCollection.Clear();
                    sortiert.ForEach((Action<Verzeichnisse>)(c => ordnerCollection.Add(c)));
                }

                treeOrdner.ItemsSource = (IEnumerable)null;
                treeOrdner.ItemsSource = VM.Ordner;

                RadTreeViewItem path = treeOrdner.GetItemByPath(ordner.OrdnerPfad, "\\");
                if (path == null)
                    return;
                path.IsSelected = true;
                path.IsExpanded = true;
                path.Focus();
            }
            catch (System.Exception ex)
            {
                Dokumentenmanagement.Utils.Message.Instance.ShowErr(ex);
            }
        }

        private void Evt_btnOK_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (!this.VM.IstOrdnerSelektiert)
                    return;
                this.VM.CloseDialog(new bool?(true));
            }
            catch (System.Exception ex)
            {
                Dokumentenmanagement.Utils.Message.Instance.ShowErr(ex);
            }
        }
    }

    public partial class OrdnerAuswaehlenWnd : Window
    {

        public OrdnerAuswaehlenWnd()
        {
            this.InitializeComponent();
        }
    }

}
