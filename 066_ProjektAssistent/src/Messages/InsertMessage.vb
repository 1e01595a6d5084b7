Imports GalaSoft.MvvmLight.Messaging

Namespace Messages
''' <summary>
''' Messaging oFever .NET 3.5 Framework
''' Neue Definition durch NugetPackage GalaSoft.MvvmLight.Messaging 
''' </summary>
Public Class InsertMessage
  Inherits MessageBase
    Public Sub New(ByVal pSender As Object, Optional pTag As Object = Nothing)
        MyBase.New(pSender)
        Me.Tag = pTag
    End Sub
    ''' <summary>
    ''' Recipients may set Cancel. Messenger.Send runs handlers synchronously, so the sender sees it
    ''' once Send returns.
    ''' </summary>
    Public Property Cancel As Boolean
    Public Property Tag As Object
End Class
End Namespace
