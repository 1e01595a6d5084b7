/*
 * Contract that maps a string key to a page type or to a page instance.
 */
using System;
using System.Windows.Controls;

namespace WinMailPro.Contracts.Services;

public interface IPageService
{
    Type GetPageType(string key);

    Page GetPage(string key);
}
