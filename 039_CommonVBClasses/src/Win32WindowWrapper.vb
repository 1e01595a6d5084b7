Imports System.Windows.Forms

''' <summary>
''' Dummy-Klasse für Zuweisung des Form-Handle an eine Messagebox.
''' </summary>
''' <remarks></remarks>
Public Class Win32WindowWrapper
	Implements System.Windows.Forms.IWin32Window

	Dim _hwnd As IntPtr

	''' <summary>
	''' Lets a raw handle serve as owner wherever an IWin32Window is expected, such as
	''' MessageBox.Show.
	''' </summary>
	Public Sub New(ByVal handle As IntPtr)
		_hwnd = handle
	End Sub

	Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
		Get
			Return _hwnd
		End Get
	End Property
End Class
