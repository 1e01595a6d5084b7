Imports GalaSoft.MvvmLight.Messaging

Namespace Messages
''' <summary>
''' Messaging oFever .NET 3.5 Framework
''' Neue Definition durch NugetPackage GalaSoft.MvvmLight.Messaging 
''' </summary>
Public Class SaveMessage
    Inherits MessageBase
    ''' <summary>
    ''' Tag defaults to Nothing, so recipients must cope with a missing tag.
    ''' </summary>
    Public Sub New(ByVal pSender As Object, Optional pTag As Object = Nothing)
        MyBase.New(pSender)
        Me.Tag = pTag
    End Sub
    Public Property Tag As Object
    ' set by the receiver that saved: whether it succeeded, and whether the sender should stop
    Public Property Success As Boolean
    Public Property Cancel As Boolean
End Class
End Namespace
