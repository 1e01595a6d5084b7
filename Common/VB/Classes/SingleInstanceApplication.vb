Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

Namespace Common.VB.Classes.SingleInstanceApplication

    ''' <summary>
    ''' The command-line arguments of a further start, handed to the running instance.
    ''' </summary>
    Public Class StartupNextInstanceEventArgs
        Inherits EventArgs
        Public Property Args As String()
    End Class

    ''' <summary>
    ''' WPF application of a program that runs once (its Application.xaml derives from this class). A further start
    ''' of the program raises StartupNextInstance here, on the UI thread of the running instance.
    ''' </summary>
    Public Class SingleInstanceApplicationBaseClass
        Inherits System.Windows.Application

        Public Event StartupNextInstance As EventHandler(Of StartupNextInstanceEventArgs)

        Friend Sub OnStartupNextInstance(pastrArgs As String())
            RaiseEvent StartupNextInstance(Me, New StartupNextInstanceEventArgs With {.Args = pastrArgs})
        End Sub
    End Class

    ''' <summary>
    ''' Runs the program's application (the class of the starting assembly that derives from
    ''' SingleInstanceApplicationBaseClass) as the only instance: a further start hands its arguments to it and ends.
    ''' </summary>
    Public Class SingleInstanceApplicationWrapper
        Inherits WindowsFormsApplicationBase

        Private _App As SingleInstanceApplicationBaseClass

        Public Sub New()
            Me.IsSingleInstance = True
        End Sub

        Protected Overrides Function OnStartup(eventArgs As ApplicationServices.StartupEventArgs) As Boolean
            Dim typApp As Type = Assembly.GetEntryAssembly().GetTypes().First(Function(t) t.IsSubclassOf(GetType(SingleInstanceApplicationBaseClass)))
            _App = CType(Activator.CreateInstance(typApp), SingleInstanceApplicationBaseClass)
            ' the resources of its Application.xaml
            typApp.GetMethod("InitializeComponent")?.Invoke(_App, Nothing)
            _App.Run()
            Return False
        End Function

        Protected Overrides Sub OnStartupNextInstance(eventArgs As ApplicationServices.StartupNextInstanceEventArgs)
            _App.Dispatcher.Invoke(Sub() _App.OnStartupNextInstance(eventArgs.CommandLine.ToArray()))
        End Sub
    End Class

End Namespace
