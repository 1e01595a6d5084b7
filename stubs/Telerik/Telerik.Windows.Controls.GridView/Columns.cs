// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.GridView): plain WPF/.NET code, called members only.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace Telerik.Windows.Controls
{
    /// <summary>Telerik grid column: a WPF template column (CellTemplate / CellEditTemplate).</summary>
    public class GridViewColumn : DataGridTemplateColumn
    {
        public string UniqueName { get; set; }

        public static readonly DependencyProperty IsVisibleProperty =
            DependencyProperty.Register(nameof(IsVisible), typeof(bool), typeof(GridViewColumn),
                new PropertyMetadata(true, (d, e) => ((DataGridColumn)d).Visibility = (bool)e.NewValue ? Visibility.Visible : Visibility.Collapsed));
        /// <summary>Shows or hides the column (on the column's Visibility).</summary>
        public bool IsVisible
        {
            get => (bool)GetValue(IsVisibleProperty);
            set => SetValue(IsVisibleProperty, value);
        }

        public DataTemplate CellEditTemplate
        {
            get => CellEditingTemplate;
            set => CellEditingTemplate = value;
        }
    }

    /// <summary>Column bound to one property of the row item (<see cref="DataMemberBinding"/>).</summary>
    public class GridViewBoundColumnBase : GridViewColumn
    {
        private BindingBase _dataMemberBinding;

        public BindingBase DataMemberBinding
        {
            get => _dataMemberBinding;
            set
            {
                _dataMemberBinding = value;
                if (SortMemberPath == null && value is Binding b && b.Path != null) SortMemberPath = b.Path.Path;
            }
        }

        public string DataFormatString { get; set; }

        /// <summary>Without a CellTemplate the cell shows the bound value as text.</summary>
        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            if (CellTemplate != null || CellTemplateSelector != null || DataMemberBinding == null)
                return base.GenerateElement(cell, dataItem);
            var text = new TextBlock();
            text.SetBinding(TextBlock.TextProperty, WithFormat(DataMemberBinding));
            return text;
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            if (CellEditingTemplate != null || CellEditingTemplateSelector != null || DataMemberBinding == null)
                return base.GenerateEditingElement(cell, dataItem);
            var box = new TextBox();
            box.SetBinding(TextBox.TextProperty, WithFormat(DataMemberBinding));
            return box;
        }

        private BindingBase WithFormat(BindingBase binding)
        {
            if (string.IsNullOrEmpty(DataFormatString) || !(binding is Binding b) || b.StringFormat != null) return binding;
            var format = DataFormatString.StartsWith("{") ? DataFormatString : "{0:" + DataFormatString + "}";
            return new Binding
            {
                Path = b.Path, Mode = b.Mode, Converter = b.Converter, ConverterParameter = b.ConverterParameter,
                ElementName = b.ElementName, UpdateSourceTrigger = b.UpdateSourceTrigger, StringFormat = format
            };
        }
    }

    public class GridViewDataColumn : GridViewBoundColumnBase
    {
    }
}

namespace Telerik.Windows.Controls.GridView
{
    /// <summary>A cell of the grid (target type of CellStyle).</summary>
    public class GridViewCell : DataGridCell
    {
    }
}
