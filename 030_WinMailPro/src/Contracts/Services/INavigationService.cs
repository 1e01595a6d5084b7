/*
 * Contract for page navigation inside a shell Frame: Initialize hands over the frame, and
 * NavigateTo, GoBack, CanGoBack and the Navigated event then work on it.
 */
using System;
using System.Windows.Controls;

namespace WinMailPro.Contracts.Services;

public interface INavigationService
{
    event System.EventHandler<string> Navigated;

    bool CanGoBack
    {
        get;
    }

    void Initialize(Frame shellFrame);

    bool NavigateTo(string pageKey, object parameter = null, bool clearNavigation = false);

    void GoBack();

    void UnsubscribeNavigation();

    void CleanNavigation();
}
