' Message for the MvvmLight messenger asking receivers to select an item, with a flag for also
' scrolling it into view.
Imports GalaSoft.MvvmLight.Messaging

Namespace Messages
''' <summary>
''' Messaging oFever .NET 3.5 Framework
''' Neue Definition durch NugetPackage GalaSoft.MvvmLight.Messaging 
''' </summary>
Public Class SetSelectedItemMessage
  Inherits MessageBase
  ''' <summary>
  ''' The sender goes to MessageBase; the item and tag are stored as given, even if Nothing.
  ''' </summary>
  Public Sub New(ByVal pSender As Object, ByVal pItem As Object, ByVal pbolScrollIntoView As Boolean, Optional pTag As Object = Nothing)
    MyBase.New(pSender)
    Me.Item = pItem
    Me.ScrollIntoView = pbolScrollIntoView
    Me.Tag = pTag
  End Sub
  Public Property Item As Object
  Public Property ScrollIntoView As Boolean
  Public Property Tag As Object
End Class
End Namespace
