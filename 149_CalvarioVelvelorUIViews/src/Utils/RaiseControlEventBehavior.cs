/*
 * Defines an attached bool property that, once set true on an element, subscribes that element to
 * the click, text-change, lost-focus, checked and unchecked routed events bubbling up from its
 * children. Each handler reports the originating control's name, type name and event name to the
 * element through IRaisesControlEvent.RaiseControlEvent, passing the new text for text changes and
 * null otherwise. The views implementing that interface then raise ControlEvent, so listeners see
 * control interactions without wiring each control. Handlers are added without handledEventsToo,
 * so events already marked handled are not reported.
 */
namespace Calvario.Velvelor.UI.Views.Utils
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using Contract;


    public sealed class RaiseControlEventBehavior
    {
        public static readonly DependencyProperty AttachProperty =
            DependencyProperty.RegisterAttached("Attach",
                                                typeof(bool),
                                                typeof(RaiseControlEventBehavior),
                                                new PropertyMetadata(false, Evt_Attached));

        public static bool GetAttach(DependencyObject dp)
        {
            // GetValue returns object, so Convert.ToBoolean turns it into bool; the registered
            // default is false.
            return Convert.ToBoolean(dp.GetValue(AttachProperty));
        }

        public static void SetAttach(DependencyObject dp, bool value)
        {
            dp.SetValue(AttachProperty, value);
        }

        private static void Evt_ButtonBase_Click(object sender, RoutedEventArgs e)
        {
            // OriginalSource is the control that raised the event, while sender is the element
            // carrying the attached property, because the handler is registered on that ancestor.
            if (e.OriginalSource is ButtonBase originalSource)
            {
                // An element that does not implement IRaisesControlEvent still receives the event,
                // but nothing is reported.
                if (sender is IRaisesControlEvent raisesControlEventSender)
                {
                    raisesControlEventSender.RaiseControlEvent(originalSource.Name
                                                            , originalSource.GetType().Name
                                                            , e.RoutedEvent.Name
                                                            , null);
                }
            }
        }

        private static void Evt_TextBoxBase_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Only TextBox sources pass, so other TextBoxBase controls raising TextChanged are
            // ignored; the current Text is sent as event data.
            if (e.OriginalSource is TextBox originalSource)
            {
                if (sender is IRaisesControlEvent raisesControlEventSender)
                {
                    raisesControlEventSender.RaiseControlEvent(originalSource.Name
                                                            , originalSource.GetType().Name
                                                            , e.RoutedEvent.Name
                                                            , originalSource.Text);
                }
            }
        }

        private static void Evt_FrameworkElement_LostFocus(object sender, RoutedEventArgs e)
        {
            // Any FrameworkElement child that loses focus is reported, so buttons and text boxes
            // both produce LostFocus reports alongside their other events.
            if (e.OriginalSource is FrameworkElement originalSource)
            {
                if (sender is IRaisesControlEvent raisesControlEventSender)
                {
                    raisesControlEventSender.RaiseControlEvent(originalSource.Name
                                                            , originalSource.GetType().Name
                                                            , e.RoutedEvent.Name
                                                            , null);
                }
            }
        }

        /// <summary>
        /// Shared by Checked and Unchecked; as no checked state is passed, listeners tell the two
        /// apart by e.RoutedEvent.Name, "Checked" or "Unchecked".
        /// </summary>
        private static void Evt_ToggleButton_CheckedChanged(object sender, RoutedEventArgs e)
        {
            if (e.OriginalSource is ToggleButton originalSource)
            {
                if (sender is IRaisesControlEvent raisesControlEventSender)
                {
                    raisesControlEventSender.RaiseControlEvent(originalSource.Name
                                                            , originalSource.GetType().Name
                                                            , e.RoutedEvent.Name
                                                            , null);
                }
            }
        }

        private static void Evt_Attached(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            if ((bool) e.NewValue)
            {
                // The cast throws if the property is set on a DependencyObject that is not a
                // FrameworkElement.
                var frameworkElement = (FrameworkElement) sender;
                // Removing before adding keeps exactly one subscription per event even when Attach
                // turns true again; delegates of the same static method compare equal, so a fresh
                // delegate instance removes the earlier one.
                frameworkElement.RemoveHandler(ButtonBase.ClickEvent, new RoutedEventHandler(Evt_ButtonBase_Click));
                frameworkElement.AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(Evt_ButtonBase_Click));
                frameworkElement.RemoveHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(Evt_TextBoxBase_TextChanged));
                frameworkElement.AddHandler(TextBoxBase.TextChangedEvent,    new TextChangedEventHandler(Evt_TextBoxBase_TextChanged));
                frameworkElement.RemoveHandler(UIElement.LostFocusEvent, new RoutedEventHandler(Evt_FrameworkElement_LostFocus));
                frameworkElement.AddHandler(UIElement.LostFocusEvent, new RoutedEventHandler(Evt_FrameworkElement_LostFocus));
                frameworkElement.RemoveHandler(ToggleButton.CheckedEvent, new RoutedEventHandler(Evt_ToggleButton_CheckedChanged));
                frameworkElement.AddHandler(ToggleButton.CheckedEvent, new RoutedEventHandler(Evt_ToggleButton_CheckedChanged));
                frameworkElement.RemoveHandler(ToggleButton.UncheckedEvent, new RoutedEventHandler(Evt_ToggleButton_CheckedChanged));
                frameworkElement.AddHandler(ToggleButton.UncheckedEvent, new RoutedEventHandler(Evt_ToggleButton_CheckedChanged));
            }
        }
    }
}
