' XAML code-behind class for Konfiguration; it adds no members here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop

Namespace Windows
Public Class Konfiguration


End Class
End Namespace
