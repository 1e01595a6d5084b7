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
    public class OrdnerAuswaehlen : UserControl, IComponentConnector
    {
        internal RadTreeView treeOrdner;
        internal Button btnOK;
        internal Button btnAbbrechen;
        internal Button btnNeu;
        private bool _contentLoaded;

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
        [DebuggerNonUserCode]
        [GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent()
        {
            if (this._contentLoaded)
                return;
            this._contentLoaded = true;
            Uri resourceLocator = new Uri("/Dokumentenmanagement;component/views/ordnerauswaehlen.xaml", UriKind.Relative);
            Application.LoadComponent((object)this, resourceLocator);
        }
        [GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        [DebuggerNonUserCode]
        [EditorBrowsable(EditorBrowsableState.Never)]
        void IComponentConnector.Connect(int connectionId, object target)
        {
            switch (connectionId)
            {
                case 1:
                    this.treeOrdner = (RadTreeView)target;
                    break;
                case 2:
                    this.btnOK = (Button)target;
                    this.btnOK.Click += new RoutedEventHandler(this.Evt_btnOK_Click);
                    break;
                case 3:
                    this.btnAbbrechen = (Button)target;
                    this.btnAbbrechen.Click += new RoutedEventHandler(this.Evt_btnAbbrechen_Click);
                    break;
                case 4:
                    this.btnNeu = (Button)target;
                    this.btnNeu.Click += new RoutedEventHandler(this.Evt_btnNeu_Click);
                    break;
                default:
                    this._contentLoaded = true;
                    break;
            }
        }
    }

    public class OrdnerAuswaehlenWnd : Window, IComponentConnector
    {
        private bool _contentLoaded;

        public OrdnerAuswaehlenWnd()
        {
            this.InitializeComponent();
        }
        [DebuggerNonUserCode]
        [GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent()
        {
            if (this._contentLoaded)
                return;
            this._contentLoaded = true;
            Uri resourceLocator = new Uri("/Dokumentenmanagement;component/views/ordnerauswaehlenwnd.xaml", UriKind.Relative);
            Application.LoadComponent((object)this, resourceLocator);
        }
        [DebuggerNonUserCode]
        [GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        void IComponentConnector.Connect(int connectionId, object target) => this._contentLoaded = true;
    }

}
