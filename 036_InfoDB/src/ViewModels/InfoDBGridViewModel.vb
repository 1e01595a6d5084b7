Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace ViewModels

    ''' <summary>
    ''' The info values of one record (Bereich, Nr) in the company database FirmenNr, as the host sets them up:
    ''' EingabeWerteEinlesen reads them (with the mandatory fields that have no value yet), EingabeWerteÜbernehmen
    ''' writes them back when editing is allowed. The database is SQL Server (SQLServer, SQLUser, SQLPassword) or JET
    ''' (DatabasePath), after DBProvider.
    ''' </summary>
    Public Class InfoDBGridViewModel

        Public ReadOnly Property EingabeWerte As New ObservableCollection(Of InfoDBEingabeWert)

        Public Property BearbeitenErlaubt As Boolean
        Public Property Bereich As String = ""
        Public Property ButtonBereichBreite As Double
        Public Property DatabasePath As String = ""
        Public Property DBProvider As String = "SQL"
        Public Property DruckenErlaubt As Boolean
        Public Property FirmenNr As Integer
        Public Property HinzufügenErlaubt As Boolean
        Public Property HwndParent As Integer
        Public ReadOnly Property IsDialog As Boolean
        Public Property KonfigÖffnenErlaubt As Boolean
        Public Property LöschenErlaubt As Boolean
        Public Property Nr As String = ""
        Public Property SQLPassword As String = ""
        Public Property SQLServer As String = ""
        Public Property SQLUser As String = ""
        Public ReadOnly Property StorageKey As String = ""
        Public Property TelerikTheme As String = ""

        Public Sub SetStorageKey(pstrStorageKey As String)
            _StorageKey = pstrStorageKey
        End Sub

        Public Sub EingabeWerteEinlesen()
            Dim errMsg As String = ""
            Dim werte = New InfoDBEingabeWertRepository(CreateDataAccess()).GetListByBereichNr(Bereich, Nr, True, errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(errMsg))
            EingabeWerte.Clear()
            werte.ForEach(AddressOf EingabeWerte.Add)
        End Sub

        ''' <summary>
        ''' A value without a record yet (RecordNr 0) is added for its field's configuration; the others are updated.
        ''' Reads the values again afterwards.
        ''' </summary>
        Public Sub EingabeWerteÜbernehmen()
            If Not BearbeitenErlaubt Then Return
            Dim repo As New InfoDBEingabeWertRepository(CreateDataAccess())
            Dim errMsg As String = ""
            For Each wert In EingabeWerte
                wert.Bereich = Bereich
                wert.Nr = Nr
                wert.GeändertWer = Environment.UserName
                wert.GeändertWann = Now
                If wert.RecordNr = 0 Then
                    wert.KonfigurationGUID = wert.Konfig.KonfigurationGUID
                    repo.Insert(wert, errMsg)
                Else
                    repo.Update(wert, errMsg)
                End If
                If Not String.IsNullOrEmpty(errMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(errMsg))
            Next
            EingabeWerteEinlesen()
        End Sub

        Private Function CreateDataAccess() As DataAccess
            Return New DataAccess With {.DBType = CType([Enum].Parse(GetType(DataAccess.EnumDBType), DBProvider, True), DataAccess.EnumDBType),
                                        .Server = SQLServer, .User = SQLUser, .Password = SQLPassword, .DatabasePath = DatabasePath, .FirmenNr = FirmenNr}
        End Function

    End Class

End Namespace
