' Message for the MvvmLight messenger announcing a pending selection change from one set of T
' items to another, with a settable Cancel flag.
Imports GalaSoft.MvvmLight.Messaging

''' <summary>
''' Messaging oFever .NET 3.5 Framework
''' Neue Definition durch NugetPackage GalaSoft.MvvmLight.Messaging 
''' </summary>
Public Class SelectionChangingMessage(Of T)
  Inherits MessageBase
  Public Sub New(ByVal pSender As Object, ByVal plisOldItems As IEnumerable(Of T), ByVal plisNewItems As IEnumerable(Of T), Optional pTag As Object = Nothing)
    MyBase.New(pSender)
    Me.OldItems = plisOldItems
    Me.NewItems = plisNewItems
    Me.Tag = pTag
  End Sub
  ''' <summary>
  ''' Cancel starts False, and nothing in this class changes it.
  ''' </summary>
  Public Property Cancel As Boolean
  Public Property OldItems As IEnumerable(Of T)
  Public Property NewItems As IEnumerable(Of T)
  Public Property Tag As Object
End Class
