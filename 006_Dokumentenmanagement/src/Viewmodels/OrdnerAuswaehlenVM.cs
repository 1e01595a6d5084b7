namespace Dokumentenmanagement.Viewmodels
{
    using Dokumentenmanagement.DB;
    using MvvmDialogs;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Windows;
    using Telerik.Windows.Controls;

    /// <summary>
    /// View model of the folder picker (OrdnerAuswaehlenWnd / OrdnerAuswaehlen): the folder tree of a category, the chosen
    /// folder, and whether new folders may be made.
    /// </summary>
    public class OrdnerAuswaehlenVM : ViewModelBase, IModalDialogViewModel
    {
        public OrdnerAuswaehlenVM(IEnumerable<Verzeichnisse> ordner, bool ordnerBearbeitungErlaubt)
        {
            Ordner = new ObservableCollection<Verzeichnisse>(ordner ?? Enumerable.Empty<Verzeichnisse>());
            OrdnerBearbeitungErlaubt = ordnerBearbeitungErlaubt;
        }

        public ObservableCollection<Verzeichnisse> Ordner { get; }

        public bool OrdnerBearbeitungErlaubt { get; }

        private Verzeichnisse _selektierterOrdner;
        public Verzeichnisse SelektierterOrdner
        {
            get => _selektierterOrdner;
            set
            {
                if (_selektierterOrdner == value) return;
                _selektierterOrdner = value;
                RaisePropertyChanged();
                RaisePropertyChanged(nameof(IstOrdnerSelektiert));
            }
        }

        public bool IstOrdnerSelektiert => SelektierterOrdner != null;

        private bool? _dialogResult;
        public bool? DialogResult
        {
            get => _dialogResult;
            private set
            {
                _dialogResult = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>Sets the result and closes the dialog window that shows this view model.</summary>
        public void CloseDialog(bool? result)
        {
            DialogResult = result;
            var wnd = Application.Current?.Windows.OfType<Window>().FirstOrDefault(w => w.DataContext == this);
            if (wnd != null) wnd.DialogResult = result;
        }
    }
}
