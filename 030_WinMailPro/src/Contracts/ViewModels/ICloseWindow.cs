/*
 * Contract a view model implements so that ShellWindowCloser can close its window and block
 * closing.
 */
using System;

namespace WinMailPro.Contracts.ViewModels;

public interface ICloseWindow
{
    Action CloseWindow
    {
        get;
        set;
    }

    bool CanCloseWindow
    {
        get;
        set;
    }
}
