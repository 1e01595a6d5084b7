using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace WinMailPro;

/// <summary>
/// chooses one template for the selected value of a combobox and another one for the items in its dropdown
/// </summary>
public class ComboBoxItemTemplateSelector : DataTemplateSelector
{
    public DataTemplate SelectedTemplate { get; set; }

    public DataTemplate DropdownTemplate { get; set; }

    public override DataTemplate SelectTemplate(object item, DependencyObject container)
    {
        DependencyObject parent = VisualTreeHelper.GetParent(container);
        while (parent != null && parent is not ComboBoxItem)
        {
            parent = VisualTreeHelper.GetParent(parent);
        }

        // only items inside the dropdown have a ComboBoxItem as ancestor
        if (parent is not ComboBoxItem)
        {
            return SelectedTemplate;
        }

        return DropdownTemplate;
    }
}
