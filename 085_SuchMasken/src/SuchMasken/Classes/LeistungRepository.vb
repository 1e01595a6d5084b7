' Loads service master records from the SLeist database and enriches them with pricing entries and
' a summed stock quantity. GetList runs the main select and passes CreateEntityFromDataRow to
' DA.DBSelect as the row factory. It then resolves each record's three group numbers against the
' LohnKalk, MatKalk and FremdKalk lists and fills Lagerbestand from an aggregated join on the
' Lagerd database. GetLangtext is a separate single-value lookup by RecordNr. Errors other than
' cancellation come back as text in the ByRef message parameter.
Namespace SuchMasken.Classes
Public Class LeistungRepository

    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess)
        Me._DA = pDA
    End Sub

    ''' <summary>
    ''' DBName and TableName are combined by DA.GetTableName for the queries here, and they also
    ''' appear in the stock join.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            Return "SLeist"
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Stammdaten"
        End Get
    End Property

    Private _DA As Common.VB.Classes.DataAccess
    Public ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Returns Langtext through a parameterized scalar query; on an exception it returns an empty
    ''' string with the message in prefstrErrMsg. On success prefstrErrMsg is left as passed in, so
    ''' callers must clear it first to tell the two cases apart.
    ''' </summary>
    Public Function GetLangtext(ByVal pintRecordNr As Integer _
                                , ByRef prefstrErrMsg As String) As String

        Dim functionReturnValue As String = String.Empty

        Try

            Dim SQL As String = "select Langtext from " & DA.GetTableName(LeistungRepository.DBName, LeistungRepository.TableName) & " where RecordNr=@RecordNr"
            Dim p As New Dictionary(Of String, Object)
            p("RecordNr") = pintRecordNr

            Return DA.CStr(DA.DBScalar(LeistungRepository.DBName, SQL, p))

        Catch ex As Exception

            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            functionReturnValue = String.Empty

        End Try

        Return functionReturnValue

    End Function

#Region "Repository methods"

    ''' <summary>
    ''' Reads columns by name, so every name here must appear in the select list of GetList. The
    ''' three group numbers are raw values that GetList later replaces.
    ''' </summary>
    Private Function CreateEntityFromDataRow(ByVal pDataReader As IDataReader) As Leistung
        Return New Leistung With {
            .EAN_Nummer = DA.CStr(pDataReader("EAN-Nummer")),
            .Festpreis = DA.CDbl(pDataReader("Festpreis")),
            .Fremdkosten = DA.CDbl(pDataReader("Fremdkosten")),
            .GeändertWann = DA.CDate(pDataReader("GeändertWann")),
            .Kurztext = DA.CStr(pDataReader("Kurztext")),
            .Lagerpreis = DA.CDbl(pDataReader("Lagerpreis")),
            .LeistNr = DA.CStr(pDataReader("LeistNr")),
            .Lohnminuten = DA.CDbl(pDataReader("Lohnminuten")),
            .MatchCode = DA.CStr(pDataReader("MatchCode")),
            .MatKosten = DA.CDbl(pDataReader("MatKosten")),
            .Mengeneinheit = DA.CStr(pDataReader("Mengeneinheit")),
            .NettoEK = DA.CDbl(pDataReader("NettoEK")),
            .RecordNr = DA.CInt(pDataReader("RecordNr")),
            .Streckenpreis = DA.CDbl(pDataReader("Streckenpreis")),
            .Warengruppe = DA.CStr(pDataReader("Warengruppe")),
            .Lohngruppe = DA.CInt(pDataReader("Lohngruppe")),
            .Materialgruppe = DA.CInt(pDataReader("Materialgruppe")),
            .Fremdgruppe = DA.CInt(pDataReader("Fremdgruppe"))
        }
    End Function

    ''' <summary>
    ''' Cancellation through pCancellationToken propagates as OperationCanceledException; any other
    ''' error gives an empty list with the message set.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String _
                               , Optional pCancellationToken As System.Threading.CancellationToken = Nothing) As List(Of Leistung)

        prefstrErrMsg = ""
        Dim functionReturnValue As List(Of Leistung)

        Try

            Dim SQL As String = "select [EAN-Nummer], Festpreis, Fremdkosten, GeändertWann, Kurztext, Lagerpreis, LeistNr, Lohnminuten, MatchCode, MatKosten, Mengeneinheit, NettoEK, RecordNr, Streckenpreis, Warengruppe, Lohngruppe, Materialgruppe, Fremdgruppe"
            SQL = SQL & " from " & DA.GetTableName(LeistungRepository.DBName, LeistungRepository.TableName)

            Dim functionReturnValueL As List(Of Leistung) = DA.DBSelect(LeistungRepository.DBName, SQL, Nothing, New Common.VB.Classes.DataAccess.CreateEntityFromDataReaderDelegate(AddressOf Me.CreateEntityFromDataRow), pCancellationToken).OfType(Of Leistung)().ToList()
            functionReturnValue = functionReturnValueL

            ' With no records, neither the pricing tables nor the stock are queried.
            If functionReturnValueL.Count > 0 Then
                'Lagerbestand zu jedem Element im Liste holen
                Dim oLohnKalkRepository As New LohnKalkRepository(DA)
                Dim oLohnKalkList As List(Of LohnKalk) = oLohnKalkRepository.GetList(prefstrErrMsg)
                ' If a pricing lookup fails, the records are returned without pricing objects or
                ' stock, and prefstrErrMsg holds that lookup's message.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return functionReturnValue
                ' Fallback for unmatched Lohngruppe values; if several entries are flagged, the
                ' first in list order wins.
                Dim oLohnKalk As LohnKalk = oLohnKalkList.FirstOrDefault(Function(k) k.DefaultLohngruppe)

                Dim oMatKalkRepository As New MatKalkRepository(DA)
                Dim oMatKalkList As List(Of MatKalk) = oMatKalkRepository.GetList(prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return functionReturnValue
                Dim oMatKalk As MatKalk = oMatKalkList.FirstOrDefault(Function(k) k.DefaultMatgruppe)

                Dim oFremdKalkRepository As New FremdKalkRepository(DA)
                Dim oFremdKalkList As List(Of FremdKalk) = oFremdKalkRepository.GetList(prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return functionReturnValue
                Dim oFremdKalk As FremdKalk = oFremdKalkList.FirstOrDefault(Function(k) k.DefaultFremdgruppe)

                For Each oLeistung As Leistung In functionReturnValueL
                    'LohnKalk
                    oLeistung.LohnKalk = oLohnKalkList.FirstOrDefault(Function(k) k.Nummer = oLeistung.Lohngruppe)
                    If IsNothing(oLeistung.LohnKalk) Then oLeistung.LohnKalk = oLohnKalk
                    If IsNothing(oLeistung.LohnKalk) Then oLeistung.LohnKalk = New LohnKalk
                    oLeistung.Lohngruppe = oLeistung.LohnKalk.Nummer

                    'MatKalk
                    oLeistung.MatKalk = oMatKalkList.FirstOrDefault(Function(k) k.Nummer = oLeistung.Materialgruppe)
                    If IsNothing(oLeistung.MatKalk) Then oLeistung.MatKalk = oMatKalk
                    If IsNothing(oLeistung.MatKalk) Then oLeistung.MatKalk = New MatKalk
                    oLeistung.Materialgruppe = oLeistung.MatKalk.Nummer

                    'FremdKalk
                    oLeistung.FremdKalk = oFremdKalkList.FirstOrDefault(Function(k) k.Nummer = oLeistung.Fremdgruppe)
                    If IsNothing(oLeistung.FremdKalk) Then oLeistung.FremdKalk = oFremdKalk
                    If IsNothing(oLeistung.FremdKalk) Then oLeistung.FremdKalk = New FremdKalk
                    oLeistung.Fremdgruppe = oLeistung.FremdKalk.Nummer
                Next

                'Lagerbestände holen
                SQL = "select sum(lager.Lagerbestand) as [Lagermenge], leist.RecordNr from " & DA.GetFullTableName("Lagerd", "Artikel") & " as lager inner join " & DA.GetFullTableName(LeistungRepository.DBName, LeistungRepository.TableName) & " as leist on lager.ArtikelNr = leist.LeistNr where lager.ArtLeistKZ='L'" &
                    " group by leist.RecordNr having sum(lager.Lagerbestand) <> 0"

                Dim ds As DataSet = DA.DBSelectDS("Lagerd", SQL, Nothing)

                'RecordNr in sortierte Liste kopieren
                Dim ListOfArtikelLIDs_Sorted As New List(Of Integer)
                For Each oDataRow As DataRow In ds.Tables(0).Rows
                    ListOfArtikelLIDs_Sorted.Add(DA.CInt(oDataRow("RecordNr")))
                Next
                ' List.BinarySearch below only gives correct results on an ascending sorted list.
                ListOfArtikelLIDs_Sorted = ListOfArtikelLIDs_Sorted.OrderBy(Function(i) i).ToList

                'nur jene Einträge aus der Artikeldaten holen, die einen Lagerbestand > 0 haben (Suche optimieren)
                Dim ListOfArtikelL As List(Of Leistung) = functionReturnValueL.Where(Function(l) ListOfArtikelLIDs_Sorted.BinarySearch(l.RecordNr) >= 0).ToList

                For Each oDataRow As DataRow In ds.Tables(0).Rows
                    If DA.CDbl(oDataRow("Lagermenge")) <> 0 Then
                        ' Records without a stock row keep the Lagerbestand they were constructed
                        ' with.
                        Dim oArtLeist As Leistung = ListOfArtikelL.Find(Function(l) l.RecordNr = DA.CInt(oDataRow("RecordNr")))
                        If Not IsNothing(oArtLeist) Then
                            oArtLeist.Lagerbestand = DA.CDbl(oDataRow("Lagermenge"))
                        End If
                    End If
                Next
            End If

        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception
            ' Records already loaded are discarded in favor of an empty list.
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            functionReturnValue = New List(Of Leistung)
        End Try

        Return functionReturnValue

    End Function

#End Region 'Repository methods

End Class
End Namespace
