/*
 * Holds the split button's entries and the currently selected one, raising PropertyChanged
 * whenever the selection is set. ClickCommand sends every click to OnClick. If the command
 * parameter is an entry, that entry becomes the selection first. Then the selected entry's action
 * runs.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Input;

namespace Calvario.SplitButton
{
    public class SplitButtonViewModel : INotifyPropertyChanged
    {
        #region fields

        SplitButtonItem _currentButtonItem;

        #endregion

        #region properties

        public ICommand ClickCommand { get; set; }
        public ObservableCollection<SplitButtonItem> ButtonItems { get; set; }

        public SplitButtonItem CurrentButtonItem
        {
            get { return _currentButtonItem; }
            set
            {
                _currentButtonItem = value;
                OnPropertyChanged(nameof(CurrentButtonItem));
            }
        }

        #endregion

        #region c'tor

        public SplitButtonViewModel(IEnumerable<SplitButtonItem> buttonItems)
        {
            ButtonItems = new ObservableCollection<SplitButtonItem>(buttonItems);
            // An empty sequence leaves no current item, so clicks do nothing until one is chosen.
            CurrentButtonItem = ButtonItems.FirstOrDefault();

            ClickCommand = new RelayCommand(OnClick,
                                            o => true);
        }

        #endregion

        #region methods

        void OnClick(object obj)
        {
            // A parameter that is not an item, such as null, keeps the current selection and
            // repeats its action.
            if (obj is SplitButtonItem item)
            {
                CurrentButtonItem = item;
            }

            // Null checks make a missing selection or missing action a silent no-op.
            CurrentButtonItem?.Action?.Invoke();
        }

        #endregion

        #region INotifyPropertyChanged Members

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName]string name = null)
        {
            PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        #endregion
    }
}
