''' <summary>
''' Hier werden die Einstellungen vorgenommen für das Design der App
''' </summary>
Partial Public Class DesignInterface
    Inherits UserControl

#Region "Eigenschaften"

#End Region

#Region "Konstruktoren und Ähnliches"
  ''' <summary>
  ''' InitializeComponent must run first; named XAML elements stay Nothing until then.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

#End Region

#Region "Interfaces und Delegates"

#End Region

#Region "Subs"
#End Region


  Private Sub radbtnSynchroZeitwerte_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSynchroZeitwerte.Click

  End Sub

End Class
