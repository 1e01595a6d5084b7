// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Data): plain WPF/.NET code, called members only.
using System.ComponentModel;
using System.Windows;

namespace Telerik.Windows.Data
{
    /// <summary>Base of the group descriptors of a grid or collection view.</summary>
    public abstract class GroupDescriptorBase : DependencyObject
    {
        public ListSortDirection? SortDirection { get; set; }
        public object DisplayContent { get; set; }
        /// <summary>Name of the property (path) that the items are grouped by.</summary>
        public abstract string GroupPropertyName { get; }
    }

    /// <summary>Groups by the property path <see cref="Member"/>.</summary>
    public class GroupDescriptor : GroupDescriptorBase
    {
        public string Member { get; set; }
        public System.Type MemberType { get; set; }
        public override string GroupPropertyName => Member;
    }

    /// <summary>Sorts by the property path <see cref="Member"/>.</summary>
    public class SortDescriptor : DependencyObject
    {
        public string Member { get; set; }
        public ListSortDirection SortDirection { get; set; }
    }
}
