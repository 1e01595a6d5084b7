' Supplies drag-and-drop data converters and a keyboard command provider for the Telerik grid
' controls. Each of the three DataConverter subclasses reads the list stored under the "DragData"
' key of a drag payload. It casts that list to a list of its own source view model and maps every
' item through the matching converter class into a new List(Of ProjektPositionViewModel). The drop
' target requests that list by the type name that GetConvertToFormats advertises.
' CdKeyboardCommandProvider changes the grid's Tab handling so that Tab only commits the current
' edit.
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.DragDrop.Behaviors
Imports ProjektAssistent.ViewModels
Imports ProjektAssistent.Converters

Namespace Classes.Telerik
    Public Class ArtikelViewModelListDragDropConverter
        Inherits Global.Telerik.Windows.DragDrop.Behaviors.DataConverter
        Public Overrides Function ConvertTo(data As Object, format As String) As Object
            Dim oResult As Object = Nothing
            Try
                ' Nothing is returned when the payload has no "DragData" entry, when a format
                ' other than the advertised list type is requested, or when the entry is not an
                ' IList(Of ArtikelViewModel). For example, a drag of LeistungViewModel items
                ' yields Nothing here.
                If DataObjectHelper.GetDataPresent(data, "DragData", False) Then
                    Select Case format
                        Case GetType(IList(Of ProjektPositionViewModel)).FullName
                            Dim liste = TryCast(DataObjectHelper.GetData(data, "DragData", False), IList(Of ArtikelViewModel))
                            If Not IsNothing(liste) Then
                                ' One converter instance serves all items, and each call builds a
                                ' fresh ProjektPosition, so three dragged articles produce three
                                ' independent positions in the same order.
                                Dim c As New ArtikelViewModelToProjektPositionViewModelConverter
                                Dim res As New List(Of ProjektPositionViewModel)
                                For Each item In liste
                                    Dim itemPos = c.Convert(item)
                                    res.Add(itemPos)
                                Next
                                oResult = res
                            End If
                    End Select
                End If
            Catch ex As Exception
                ' Any exception during conversion is shown in a message box and swallowed, so the
                ' caller receives Nothing.
                Common.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
            Return oResult
        End Function

        ''' <summary>
        ''' The single format returned here is the full type name that ConvertTo matches in its
        ''' Select Case, so both places must use the same type.
        ''' </summary>
        Public Overrides Function GetConvertToFormats() As String()
            Return New String() {GetType(IList(Of ProjektPositionViewModel)).FullName}
        End Function
    End Class

    Public Class LeistungViewModelListDragDropConverter
        Inherits Global.Telerik.Windows.DragDrop.Behaviors.DataConverter
        Public Overrides Function ConvertTo(data As Object, format As String) As Object
            Dim oResult As Object = Nothing
            Try
                ' Same steps as ArtikelViewModelListDragDropConverter, but the payload must be an
                ' IList(Of LeistungViewModel) and items are mapped with
                ' LeistungViewModelToProjektPositionViewModelConverter.
                If DataObjectHelper.GetDataPresent(data, "DragData", False) Then
                    Select Case format
                        Case GetType(IList(Of ProjektPositionViewModel)).FullName
                            Dim liste = TryCast(DataObjectHelper.GetData(data, "DragData", False), IList(Of LeistungViewModel))
                            If Not IsNothing(liste) Then
                                Dim c As New LeistungViewModelToProjektPositionViewModelConverter
                                Dim res As New List(Of ProjektPositionViewModel)
                                For Each item In liste
                                    Dim itemPos = c.Convert(item)
                                    res.Add(itemPos)
                                Next
                                oResult = res
                            End If
                    End Select
                End If
            Catch ex As Exception
                Common.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
            Return oResult
        End Function

        Public Overrides Function GetConvertToFormats() As String()
            Return New String() {GetType(IList(Of ProjektPositionViewModel)).FullName}
        End Function
    End Class

    Public Class TitelViewModelListDragDropConverter
        Inherits Global.Telerik.Windows.DragDrop.Behaviors.DataConverter
        Public Overrides Function ConvertTo(data As Object, format As String) As Object
            Dim oResult As Object = Nothing
            Try
                ' Same steps as the other two converters, but the payload must be an IList(Of
                ' TitelViewModel) and items are mapped with
                ' TitelViewModelToProjektPositionViewModelConverter.
                If DataObjectHelper.GetDataPresent(data, "DragData", False) Then
                    Select Case format
                        Case GetType(IList(Of ProjektPositionViewModel)).FullName
                            Dim liste = TryCast(DataObjectHelper.GetData(data, "DragData", False), IList(Of TitelViewModel))
                            If Not IsNothing(liste) Then
                                Dim c As New TitelViewModelToProjektPositionViewModelConverter
                                Dim res As New List(Of ProjektPositionViewModel)
                                For Each item In liste
                                    Dim itemPos = c.Convert(item)
                                    res.Add(itemPos)
                                Next
                                oResult = res
                            End If
                    End Select
                End If
            Catch ex As Exception
                Common.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
            Return oResult
        End Function

        Public Overrides Function GetConvertToFormats() As String()
            Return New String() {GetType(IList(Of ProjektPositionViewModel)).FullName}
        End Function
    End Class

    ''' <summary>
    ''' Class that redefines the default keyboard commands provider so that the Tab key only commits the current edit.
    ''' </summary>
    Class CdKeyboardCommandProvider
        Inherits DefaultKeyboardCommandProvider

        Private parentGrid As GridViewDataControl

        Public Sub New(ByVal grid As GridViewDataControl)
            MyBase.New(grid)
            Me.parentGrid = grid
        End Sub

        ''' <summary>
        ''' For Tab, the base provider's whole command list is discarded and replaced by CommitEdit
        ''' alone, while every other key keeps the commands the base provider returns.
        ''' </summary>
        Public Overrides Function ProvideCommandsForKey(
            ByVal penuKey As System.Windows.Input.Key
            ) As IEnumerable(Of System.Windows.Input.ICommand)
            ' ToList copies the base sequence into a mutable list so that it can be cleared and
            ' extended below.
            Dim retValue = MyBase.ProvideCommandsForKey(penuKey).ToList

            If penuKey = System.Windows.Input.Key.Tab Then
                retValue.Clear()
                retValue.Add(RadGridViewCommands.CommitEdit)
            End If

            Return retValue
        End Function
    End Class
    
End Namespace
