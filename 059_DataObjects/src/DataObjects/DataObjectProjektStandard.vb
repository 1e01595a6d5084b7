' Holds one standard-project entry with its Lohnarten collection and offers two shared helpers.
' One finds the position of an entry in AppSettings.ProjektListStandard by StdPrjIndex; the other
' copies an entry by reflection so that the copy gets its own Lohnarten collection.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls

Namespace DataObjects
    Public Class DataObjectProjektStandard

        Public Property StdPrjIndex As Int32
        Public Property Bezeichnung As String
        Public Property KurzBezeichnung As String
        Public Property GültigMitarbeiter As Boolean
        Public Property GültigFahrzeugGerät As Boolean
        Public Property Fix As Boolean
        Public Property LA_Nummer As String
        Public Property Lohnarten As ObservableCollection(Of DataObjectLohnart)
        Public Property LohnartSelectedIndex As Integer
        Public Property PrjStart As Date?

        ''' <summary>
        ''' Returns the zero-based position of the first entry whose StdPrjIndex matches, suitable
        ''' as a selected index; for example, a match on the third entry returns 2.
        ''' </summary>
        Public Shared Function GetSelectedIndexProjektStandard(pintPrjIndex As Integer) As Integer
            Try

                Dim _Index As Integer = 0
                For Each projektStandard As DataObjectProjektStandard In AppSettings.ProjektListStandard
                    If projektStandard.StdPrjIndex = pintPrjIndex Then
                        Return _Index
                    End If
                    _Index += 1
                Next
                ' -1 when nothing matches, the usual value for no selection.
                Return -1

            Catch ex As Exception
                ' After the error box the function ends without a Return, so the caller receives
                ' Integer's default 0, the same value as a match on the first entry.
                CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try

        End Function

        ''' <summary>
        ''' Copies every public readable and writable instance property from original to a new
        ''' object; original must not be Nothing, because GetValue is called on it for each
        ''' property.
        ''' </summary>
        Public Shared Function DeepCopyDataObjectProjektStandard(original As DataObjectProjektStandard) As DataObjectProjektStandard
            Dim copy As New DataObjectProjektStandard()

            ' Kopiere alle Eigenschaften
            For Each prop In GetType(DataObjectProjektStandard).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If prop.CanRead AndAlso prop.CanWrite Then
                    ' Hole den Wert der Eigenschaft aus dem Originalobjekt
                    Dim value = prop.GetValue(original)

                    ' Prüfe, ob die Eigenschaft ein Referenztyp ist
                    If prop.PropertyType.IsValueType OrElse prop.PropertyType = GetType(String) Then
                        prop.SetValue(copy, value)
                    ElseIf TypeOf value Is ObservableCollection(Of DataObjectLohnart) Then
                        ' The copy gets a new ObservableCollection holding the same
                        ' DataObjectLohnart items, so adding or removing items on one object
                        ' leaves the other unchanged, while changes made inside a shared item are
                        ' seen by both.
                        prop.SetValue(copy, New ObservableCollection(Of DataObjectLohnart)(DirectCast(value, ObservableCollection(Of DataObjectLohnart))))
                    Else
                        ' Also reached when Lohnarten is Nothing, because TypeOf Nothing Is ... is
                        ' False, so the copy then gets Nothing as well.
                        prop.SetValue(copy, value)
                    End If
                End If
            Next

            Return copy
        End Function

    End Class
End Namespace
