' Holds one project's data together with derived values: the date of its first final invoice and a
' display header built from project number, search term, customer and repair flag. It also offers
' a reflection-based property copy and static comparison functions in the Comparison(Of T) shape,
' so they can be passed to List.Sort. The project number "99999999" is treated specially both in
' the header and in the planning sort order.
Imports Common.VB.Data.Entities

Namespace DataObjects
    <Serializable>
    Public Class DataObjectProjekt
        ' Felder entsprechend der Tabelle Projekt_Projektdaten
        '
        ' Zusätzliche Felder
        Public Property Aktiviert As Boolean
        Public Property BauleiterName As String
        Public Property BauleiterPersNr As String
        Public Property BilderFileInfos As List(Of IO.FileInfo)
        Public Property InAktivGültigAb As Nullable(Of DateTime)
        Public Property Index As Int32
        Public Property InTagesplanung As Boolean
        Public Property IsSelected As Boolean
        ''' <summary>
        ''' Only the first element's Datum is used, by SortForTagesplanung; it is not the minimum
        ''' over all positions.
        ''' </summary>
        Public Property ItemsSource As List(Of DataObjectProjektPosition)
        Public Property Kunde As String
        Public Property KundenNr As String
        Public Property LKZ As String
        Public Property Notizen As String
        Public Property PLZ As String
        Public Property PrjBezeichnung As String
        Public Property PrjEndeFix As Nullable(Of DateTime)
        ''' <summary>
        ''' The value "99999999" replaces the header with fixed text and moves the project ahead in
        ''' SortForTagesplanung.
        ''' </summary>
        Public Property PrjNr As String
        Public Property Reparatur As Boolean
        Public Property Suchbegriff As String
        Public Property Telefon As String
        Public Property ZusatzInfoboard As String
        Public Property PrjStart As Nullable(Of DateTime)

        'Neue Felder für Arbeitsauftrag und Rechnung
        Public Property Rechnungen As List(Of RechausRechnung)
        Public Property Pinned As Boolean
        Public Property Arbeitsauftrag As Boolean
        ''' <summary>
        ''' Gives the Datum of the first invoice whose Rechnungsart equals "Rechnung" or
        ''' "Schluß-Rechnung", ignoring case. It gives Nothing when Rechnungen is Nothing or no
        ''' invoice matches.
        ''' </summary>
        Public ReadOnly Property RechnungsDatum As Nullable(Of Date)
            Get
                ' true, wenn Rechnungsart "Rechnung" oder "Schluß-Rechnung"
                Return Rechnungen?.FirstOrDefault(Function(r) ((String.Equals(r.Rechnungsart, "Rechnung", StringComparison.OrdinalIgnoreCase)) Or
                                               String.Equals(r.Rechnungsart, "Schluß-Rechnung", StringComparison.OrdinalIgnoreCase)))?.Datum
            End Get
        End Property
        'Combines important fields into a header string for use in UI elements.
        Public ReadOnly Property Header() As String
            Get
                Dim tmp As String = ""

                If PrjNr = "99999999" Then
                    tmp = "Krankheit, Urlaub, Instandsetzung, ..."
                Else
                    tmp = PrjNr + " - "
                    If Not String.IsNullOrEmpty(Me.Suchbegriff) Then
                        tmp += Me.Suchbegriff + ", "
                    End If
                    If Not String.IsNullOrEmpty(Me.Kunde) Then
                        tmp += Me.Kunde
                    End If
                    ' Removes the dangling dash when both Suchbegriff and Kunde are empty. For
                    ' example, "123 - " trims to "123 -" (length 5), so Substring(0, 4) leaves
                    ' "123 ".
                    If tmp.Trim.EndsWith("-") Then tmp = tmp.Substring(0, tmp.Trim.Length - 1)

                    If Me.Reparatur Then
                        tmp += " (Reparatur)"
                    End If
                End If

                Return tmp
            End Get
        End Property
        ''' <summary>
        ''' Copies every public instance property that has both a getter and a setter. Read-only
        ''' properties such as Header and RechnungsDatum are not copied; the new object derives them
        ''' again from the copied fields.
        ''' </summary>
        Public Shared Function DeepCopyDataObjectProjekt(original As DataObjectProjekt) As DataObjectProjekt
            Dim copy As New DataObjectProjekt()

            ' Iterate over each property in the DataObjectProjekt class
            For Each prop As Reflection.PropertyInfo In GetType(DataObjectProjekt).GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                ' Ensure the property is readable and writable
                If prop.CanRead AndAlso prop.CanWrite Then
                    ' Retrieve the property value from the original object
                    Dim value As Object = prop.GetValue(original)

                    ' If the property type is a value type or string, copy it directly (immutable types)
                    If prop.PropertyType.IsValueType OrElse prop.PropertyType = GetType(String) Then
                        prop.SetValue(copy, value)
                    Else
                        ' Handle other reference types (e.g., custom classes)
                        prop.SetValue(copy, value)
                    End If
                End If
            Next

            Return copy
        End Function
        Public Shared Function SortProjekteByPrjNr(item1 As DataObjectProjekt, item2 As DataObjectProjekt) As Integer
            Dim result As Integer

            ' Uses String.CompareTo, which compares by the current culture. It throws if
            ' item1.PrjNr is Nothing.
            result = item1.PrjNr.CompareTo(item2.PrjNr)

            Return result
        End Function
        Public Shared Function SortProjekteByPrjNrDesc(item1 As DataObjectProjekt, item2 As DataObjectProjekt) As Integer
            Dim result As Integer

            ' Swaps the operands to give descending order. Here item2.PrjNr must not be Nothing.
            result = item2.PrjNr.CompareTo(item1.PrjNr)

            Return result
        End Function
        ''' <summary>
        ''' Sorts by these keys in turn: pinned first, then the date of the first position, then
        ''' "99999999" first, then PrjStart, and finally PrjNr ascending.
        ''' </summary>
        Public Shared Function SortForTagesplanung(item1 As DataObjectProjekt, item2 As DataObjectProjekt) As Integer
            Dim result As Integer

            ' new 20231204: Pinned Projekte nach oben sortieren
            result = item2.Pinned.CompareTo(item1.Pinned)
            ' True.CompareTo(False) is 1, so with item1 unpinned and item2 pinned the result is 1
            ' and item1 sorts after item2.
            If result <> 0 Then
                Return result
            End If
            ' end new 20231204

            Dim start1 As DateTime = If(IsNothing(item1.ItemsSource?.FirstOrDefault), #1/1/1900#, item1.ItemsSource.First.Datum.Date)
            ' A project with no positions gets 1/1/1900, so it sorts before projects that have
            ' dated positions.
            Dim start2 As DateTime = If(IsNothing(item2.ItemsSource?.FirstOrDefault), #1/1/1900#, item2.ItemsSource.First.Datum.Date)
            result = start1.CompareTo(start2)
            If result <> 0 Then
                Return result
            End If

            ' 99999999 nach oben sortieren
            Dim prj1Is99999999 = item1.PrjNr = "99999999"
            Dim prj2Is99999999 = item2.PrjNr = "99999999"
            ' The operands are reversed as with Pinned, so a project numbered "99999999" comes
            ' before any other project with the same first-position date.
            result = prj2Is99999999.CompareTo(prj1Is99999999)
            If result <> 0 Then
                Return result
            End If


            ' A missing PrjStart also falls back to 1/1/1900 and therefore sorts first among
            ' otherwise equal projects.
            Dim start_1 As DateTime = If(item1.PrjStart, #1/1/1900#)
            Dim start_2 As DateTime = If(item2.PrjStart, #1/1/1900#)
            result = start_1.CompareTo(start_2)
            If result <> 0 Then
                Return result
            End If

            result = item1.PrjNr.CompareTo(item2.PrjNr)

            Return result
        End Function
    End Class
End Namespace
