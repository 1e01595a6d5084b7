/*
 * Reads and writes public properties of controls inside one parent element, with the control and
 * the property both given by name and resolved through reflection. Lookup first tries the parent's
 * name scope, then falls back to the elements returned by UIControlFinder.FindLogicalChildren,
 * matched case-insensitively. A missing control or property yields null or false instead of an
 * exception.
 */
namespace Calvario.Velvelor.UI.Views.Utils
{
    using System;
    using System.Linq;
    using System.Reflection;
    using System.Windows;


    public class ControlPropertyAccessor
    {
        private readonly FrameworkElement _ParentControl;

        public ControlPropertyAccessor(FrameworkElement parentControl)
        {
            this._ParentControl = parentControl;
        }

        private FrameworkElement FindControl(string controlName)
        {
            var ctlFE = _ParentControl.FindName(controlName) as FrameworkElement;
            // Example: a request for "txtplz" misses FindName, which is case-sensitive, but still
            // matches a child named txtPLZ in this fallback.
            ctlFE = ctlFE ?? UIControlFinder.FindLogicalChildren<FrameworkElement>(_ParentControl).FirstOrDefault(c => string.Equals(c.Name, controlName, StringComparison.OrdinalIgnoreCase));
            return ctlFE;
        }

        public object GetCtlPropVal(string controlName
                                  , string propertyName)
        {
            var ctlFE = FindControl(controlName);
            if (ctlFE == null)
            {
                return null;
            }

            // GetProperty matches public properties by exact, case-sensitive name on the control's
            // runtime type.
            var pInfo = ctlFE.GetType().GetProperty(propertyName);
            if (pInfo == null)
            {
                return null;
            }
            return pInfo.GetValue(ctlFE);
        }

        public bool SetCtlPropVal(string controlName
                                , string propertyName
                                , object propertyValue)
        {
            var ctlFE = FindControl(controlName);
            if (ctlFE == null)
            {
                return false;
            }

            var pInfo = ctlFE.GetType().GetProperty(propertyName);
            if (pInfo == null)
            {
                return false;
            }
            // No conversion is attempted; SetValue throws if the value does not fit the property
            // type or the property has no setter.
            pInfo.SetValue(ctlFE, propertyValue);

            return true;
        }
    }
}
