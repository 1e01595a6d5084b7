// Stand-in for the AutoCompleteTextBox WPF control library (not the real library): an editable combo box that offers
// the items of its ItemsSource, and the suggestion provider interface. Only what the code uses.
using System.Collections;
using System.Windows;
using System.Windows.Controls;

namespace AutoCompleteTextBox.Editors
{
    public interface ISuggestionProvider
    {
        IEnumerable GetSuggestions(string filter);
    }

    public class AutoCompleteTextBox : ComboBox
    {
        public AutoCompleteTextBox() { IsEditable = true; }

        public static readonly DependencyProperty TextMemberPathProperty = DependencyProperty.Register(nameof(TextMemberPath), typeof(string), typeof(AutoCompleteTextBox));
        public static readonly DependencyProperty SortMemberPathProperty = DependencyProperty.Register(nameof(SortMemberPath), typeof(string), typeof(AutoCompleteTextBox));
        public static readonly DependencyProperty SearchOnCharactersProperty = DependencyProperty.Register(nameof(SearchOnCharacters), typeof(bool), typeof(AutoCompleteTextBox));
        public static readonly DependencyProperty DelayProperty = DependencyProperty.Register(nameof(Delay), typeof(int), typeof(AutoCompleteTextBox));

        public string TextMemberPath { get => (string)GetValue(TextMemberPathProperty); set => SetValue(TextMemberPathProperty, value); }
        public string SortMemberPath { get => (string)GetValue(SortMemberPathProperty); set => SetValue(SortMemberPathProperty, value); }
        public bool SearchOnCharacters { get => (bool)GetValue(SearchOnCharactersProperty); set => SetValue(SearchOnCharactersProperty, value); }
        public int Delay { get => (int)GetValue(DelayProperty); set => SetValue(DelayProperty, value); }

        /// <summary>The text box of the control's template.</summary>
        public TextBox Editor => GetTemplateChild("PART_EditableTextBox") as TextBox;

        /// <summary>Gives the offered items for the typed text (set: the list follows the text).</summary>
        public ISuggestionProvider Provider { get; set; }

        protected override void OnKeyUp(System.Windows.Input.KeyEventArgs e)
        {
            base.OnKeyUp(e);
            if (Provider != null && !IsDropDownOpen) { ItemsSource = Provider.GetSuggestions(Text ?? ""); IsDropDownOpen = HasItems; }
        }
    }
}
