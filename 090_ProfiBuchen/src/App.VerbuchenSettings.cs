/*
 * Adds to the application class one static VerbuchenSettings field that any code in the program
 * can read or replace.
 */
using System.Runtime.Remoting.Messaging;
using System.Windows;
using Dokumentenmanagement.API;
using NLog;
using Syncfusion.Licensing;

namespace ProfiBuchen
{
    /// <summary>
    /// Interaktionslogik für "App.xaml"
    /// </summary>
    public partial class App : Application
    {
        public static VerbuchenSettings VerbuchenSettings;
    }
}
