' Loads every row of the ProjekteStandard table in the Plan_BZP database into
' Plan_BZP_ProjekteStandard objects. GetStandardProjekte runs one unfiltered query with a fixed
' column list and hands each row to InitByDataRow, so both places must name the same columns.
Imports Common.VB.Classes

Namespace Classes.DataClasses

    Public Class Plan_BZP_ProjekteStandard

        Public Const DBNAME As String = "Plan_BZP"
        Public Const TABLENAME As String = "ProjekteStandard"

#Region "Properties"

        Public Property StdPrjIndex As Long
        Public Property Bezeichnung As String
        Public Property KurzBezeichnung As String
        Public Property GültigMitarbeiter As Boolean
        Public Property GültigFahrzeugGerät As Boolean
        Public Property Fix As Boolean
        Public Property LA_Nummer As String

#End Region

#Region "Functions"

        ''' <summary>
        ''' StdPrjIndex is read as a Long, the same type as the StdPrjIndex property of
        ''' Plan_Projektdaten; the other fields each map one column.
        ''' </summary>
        Private Sub InitByDataRow(ByVal pRow As DataRow)

            Me.StdPrjIndex = DataAccess.CLng(pRow("StdPrjIndex"))
            Me.Bezeichnung = DataAccess.CStr(pRow("Bezeichnung"))
            Me.KurzBezeichnung = DataAccess.CStr(pRow("KurzBezeichnung"))
            Me.GültigMitarbeiter = DataAccess.CBool(pRow("GültigMitarbeiter"))
            Me.GültigFahrzeugGerät = DataAccess.CBool(pRow("GültigFahrzeugGerät"))
            Me.Fix = DataAccess.CBool(pRow("Fix"))
            Me.LA_Nummer = DataAccess.CStr(pRow("LA_Nummer"))

        End Sub

        Public Shared Function GetStandardProjekte(ByVal pDA As DataAccess) As List(Of Plan_BZP_ProjekteStandard)

            GetStandardProjekte = New List(Of Plan_BZP_ProjekteStandard)

            Dim arrReturn As New List(Of Plan_BZP_ProjekteStandard)

            'Holen aller Tabelleneinträge
            Dim sqlSelect As String

            sqlSelect = "select StdPrjIndex, Bezeichnung, KurzBezeichnung, GültigMitarbeiter, GültigFahrzeugGerät, Fix, LA_Nummer "
            ' The column list above ends with a space, so this part can start directly with from.
            sqlSelect &= "from " & pDA.GetFullTableName(DBNAME, TABLENAME)

            Dim dtblResult As DataSet = pDA.DBSelectDS(DBNAME, sqlSelect, Nothing)
            ' No filter or parameters are passed, so the whole table comes back; an empty table
            ' gives an empty list.
            For Each dRow As DataRow In dtblResult.Tables(0).Rows
                Dim tmp As New Plan_BZP_ProjekteStandard
                tmp.InitByDataRow(dRow)
                arrReturn.Add(tmp)
            Next

            Return arrReturn
        End Function

#End Region

    End Class

End Namespace
