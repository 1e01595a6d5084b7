Imports System.Windows.Forms

Namespace Common.Classes


''' <summary>
''' Windows.Forms Window Wrapper
''' </summary>
''' <remarks>
''' Bei bestimmten Klassen gibt es die Handle-Methoden (z.B. Handle), die eine Instanz, die vom Typ 
''' System.Windows.Forms.IWin32Window angefordert ist. Im .NET Framework wird keine solche Klasse 
''' bereitgestellt. Diese Klasse überbrückt das Problem.
''' </remarks>
Public Class Win32WindowWrapper
    Implements IWin32Window


#Region "Variablen"

    ''' ----------------------------------------------------------------------------------------------------
    Private _hwnd As IntPtr

#End Region

#Region "Eigenschaften"

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            ' This lets a raw window handle serve wherever Windows Forms expects an IWin32Window,
            ' such as the owner argument of ShowDialog.
            Return _hwnd
        End Get
    End Property

#End Region

#Region "Konstruktoren"

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub New(ByVal handle As IntPtr)
        ' The handle is stored as given, without validation. The wrapper never closes or releases
        ' the window.
        _hwnd = handle
    End Sub

#End Region

End Class


End Namespace
