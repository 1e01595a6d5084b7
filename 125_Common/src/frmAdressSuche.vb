''' <summary>
''' Lets the user search one address group, chosen by option buttons, and pick a row from the
''' results grid, handing back the group letter followed by the KundenNr. Search runs on the Show
''' button, on Enter in the text box, and on an option change once Load has finished. It asks
''' WDSuchen for the data, so that property must be set before any search. GetCustomerTable selects
''' the table to query, and GetCustomerKZ supplies the letter that btnOK_Click prefixes to
''' ReturnValue; for example, Kunden with KundenNr 1042 yields "K1042".
''' </summary>
Public Class frmAdressSuche
    ''' <summary>
    ''' Replaced by a new view over the freshly loaded table on every search.
    ''' </summary>
    Private dv As DataView = Nothing
    ''' <summary>
    ''' Stays False until Load runs, so CheckedChanged events raised while the form is initialised
    ''' do not start a search before WDSuchen is assigned.
    ''' </summary>
    Private LoadCompleted As Boolean = False
    Private mySuchfunktion As clsSuchDBFunc
    Private MySucheInAdressGruppe As String
    Private MyReturn As String = ""

    Public Property WDSuchen() As clsSuchDBFunc
        Get
            Return mySuchfunktion
        End Get
        Set(ByVal value As clsSuchDBFunc)
            Me.mySuchfunktion = value
        End Set
    End Property

    ' K , L , A oder S (Kunde-Lieferant-Architekt-Sonstige)
    Public Property SucheInAdressGruppe() As String
        Get
            Return MySucheInAdressGruppe
        End Get
        Set(ByVal value As String)
            MySucheInAdressGruppe = value
        End Set
    End Property

    ''' <summary>
    ''' Stays "" if OK is pressed without a current row.
    ''' </summary>
    Public Property ReturnValue() As String
        Get
            Return MyReturn
        End Get
        Set(ByVal value As String)
            MyReturn = value
        End Set
    End Property

    Private Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Search()
    End Sub

    Private Sub frmAdressSuche_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadCompleted = True
    End Sub

    Sub Search()
        ' These fields are both matched against the search text and shown as columns; KundenNr
        ' must stay in the list because btnOK_Click reads that column.
        Dim strSearch As String = "KundenNr, AdressAnrede, Name1, Name2, Straße, PLZ1, Ort, Telefon1, Telefon2, Telefax, Mobil1, Mobil2, Branche, eMail, Homepage "
        Dim strWhere As String = ""
        Dim strTemp As String = Trim(txtSuchbegriff.Text)
        If strTemp.Length > 0 Then strWhere = strWhere & "WHERE " & WDSuchen.SuchText(strSearch, txtSuchbegriff.Text)
        strWhere = strWhere & " ORDER BY Name1"

        Dim dtTabelle As DataTable = New DataTable
        ' GetDatenAdressen builds its own WHERE clause from the untrimmed text and queries the
        ' table chosen by the checked option.
        dtTabelle = WDSuchen.GetDatenAdressen(GetCustomerTable, strSearch, txtSuchbegriff.Text)
        dv = New DataView(dtTabelle)
        Me.dgvAdressen.DataSource = dv
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' An empty result or no selection leaves no current row.
        If dgvAdressen.CurrentRow Is Nothing OrElse dgvAdressen.CurrentRow.Index < 0 Then
            ReturnValue = ""
        Else
            ReturnValue = GetCustomerKZ() & dgvAdressen("KundenNr", dgvAdressen.CurrentRow.Index).Value.ToString
        End If
    End Sub

    ''' <summary>
    ''' Select Case True returns the letter of the first checked option, or "" when none is checked.
    ''' </summary>
    Private Function GetCustomerKZ() As String
        Dim Result As String = ""

        Select Case True
            Case optKunden.Checked
                Result = "K"
            Case optLieferanten.Checked
                Result = "L"
            Case optArchitekt.Checked
                Result = "A"
            Case optInteressenten.Checked
                Result = "I"
            Case optSonstige.Checked
                Result = "S"
        End Select

        Return Result
    End Function

    ''' <summary>
    ''' If no option is checked, eDB.Keine is passed to the query.
    ''' </summary>
    Private Function GetCustomerTable() As cdDataBase.eDB
        Dim Result As cdDataBase.eDB

        Select Case True
            Case optKunden.Checked
                Result = cdDataBase.eDB.Kunden
            Case optLieferanten.Checked
                Result = cdDataBase.eDB.Lieferanten
            Case optArchitekt.Checked
                Result = cdDataBase.eDB.Architekten
            Case optInteressenten.Checked
                Result = cdDataBase.eDB.Interessenten
            Case optSonstige.Checked
                Result = cdDataBase.eDB.Adressen
            Case Else
                Result = cdDataBase.eDB.Keine
        End Select

        Return Result
    End Function

    Private Sub OptionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optArchitekt.CheckedChanged, optInteressenten.CheckedChanged, optKunden.CheckedChanged, optLieferanten.CheckedChanged, optSonstige.CheckedChanged
        If LoadCompleted Then
            Search()
        End If
    End Sub

    ''' <summary>
    ''' Only Enter triggers a search; other keys just edit the text.
    ''' </summary>
    Private Sub txtSuchbegriff_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSuchbegriff.KeyUp
        If e.KeyCode = Keys.Enter Then
            Search()
        End If
    End Sub

    Private Sub btnShow_Click1(sender As System.Object, e As System.EventArgs) Handles btnShow.Click
        Search()
    End Sub
End Class
