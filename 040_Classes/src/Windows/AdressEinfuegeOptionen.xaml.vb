' XAML code-behind class for AdressEinfuegeOptionen; it adds no members here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop

Namespace Windows
Public Class AdressEinfuegeOptionen


End Class
End Namespace
