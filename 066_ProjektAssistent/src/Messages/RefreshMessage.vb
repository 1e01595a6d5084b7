Imports GalaSoft.MvvmLight.Messaging

Namespace Messages
''' <summary>
''' Messaging oFever .NET 3.5 Framework
''' Neue Definition durch NugetPackage GalaSoft.MvvmLight.Messaging 
''' </summary>
Public Class RefreshMessage
  Inherits MessageBase
  Public Sub New(ByVal pSender As Object, pstrPropertyName As String, Optional pTag As Object = Nothing)
    MyBase.New(pSender)
    ' The name is stored unchecked; recipients decide what a null or empty name means.
    Me.PropertyName = pstrPropertyName
    Me.Tag = pTag
  End Sub
  Public Property PropertyName As String
  Public Property Tag As Object
End Class
End Namespace
