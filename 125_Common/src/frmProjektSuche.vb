' Project search dialog. The caller assigns WDSuchenDB and WDSucheSonst, optionally sets
' SucheNurStadtteil, then calls init before the form is used. Search, run by btnShow or Enter,
' builds comma-separated field lists from WDSucheSonst, loads a DataTable through GetDatenProjekt
' and binds it to the grid. OK stores the PrjNr of the current row in ReturnValue.
Imports Common.Classes

Public Class frmProjektSuche
    ''' <summary>
    ''' Holds the view bound to dgvProjekte; each Search replaces it.
    ''' </summary>
    Dim dv As DataView = Nothing
    Dim LoadCompleted As Boolean = False
    Dim SucheNach_Felder() As String
    Dim mySuchfunktion As clsSuchDBFunc
    Dim mySucheSonst As clsSuchenSonst
    Dim MyReturn As String = ""
    ''' <summary>
    ''' When True, the search uses only field index 3 and the field checklist is hidden.
    ''' </summary>
    Dim MySucheStadtteilOnly As Boolean

    Property WDSuchenDB() As clsSuchDBFunc
        Get
            Return mySuchfunktion
        End Get
        Set(ByVal value As clsSuchDBFunc)
            mySuchfunktion = value
        End Set
    End Property
    Property WDSucheSonst() As clsSuchenSonst
        Get
            Return mySucheSonst
        End Get
        Set(ByVal value As clsSuchenSonst)
            mySucheSonst = value
        End Set
    End Property

    Property ReturnValue() As String
        Get
            Return MyReturn
        End Get
        Set(ByVal value As String)
            MyReturn = value
        End Set
    End Property

    Property SucheNurStadtteil() As Boolean
        Get
            Return MySucheStadtteilOnly
        End Get
        Set(ByVal value As Boolean)
            MySucheStadtteilOnly = value
        End Set
    End Property
    ''' <summary>
    ''' Items are appended, so each call adds another 11 entries to chklbSucheNach.
    ''' </summary>
    Sub init()
        Dim i As Integer

        If SucheNurStadtteil Then
            chklbSucheNach.Visible = False
            lblSucheNach.Visible = False
        Else
            chklbSucheNach.Visible = True
            lblSucheNach.Visible = True
            ' ReDim with bound 10 gives 11 elements (0 to 10), matching the fixed 0 To 10 loops in
            ' Search and Feldliste_Anzeige.
            ReDim SucheNach_Felder(10)

            For i = 0 To SucheNach_Felder.Length - 1
                ' With False, SetSearchFieldName_PrjVor gives the text used as captions and
                ' headers; with True, it gives the names used as grid column keys and in the field
                ' lists.
                SucheNach_Felder(i) = WDSucheSonst.SetSearchFieldName_PrjVor(i, False)
            Next
            With chklbSucheNach
                For i = 0 To SucheNach_Felder.Length - 1
                    ' Only indices 0 and 1 start checked, so a first search looks in those two
                    ' fields.
                    If i <= 1 Then
                        .Items.Add(SucheNach_Felder(i).ToString, True)
                    Else
                        .Items.Add(SucheNach_Felder(i).ToString, False)
                    End If
                Next
            End With
        End If
    End Sub
    Sub Search()
        Dim myAdresseDat As New DataTable

        If txtSuchbegriff.Text.Length > 0 Then
            myAdresseDat = WDSuchenDB.GetDatenProjekt(cdDataBase.eDB.Projekt, Feldliste_SucheNach, txtSuchbegriff.Text, Feldliste_Anzeige)

        Else
            myAdresseDat = WDSuchenDB.GetDatenProjekt(cdDataBase.eDB.Projekt, "", "", Feldliste_Anzeige)
        End If
        dv = New DataView(myAdresseDat)
        dgvProjekte.DataSource = dv

        ' Columns are found by the True-form name, so GetDatenProjekt must return columns under
        ' those names.
        dgvProjekte.Columns(WDSucheSonst.SetSearchFieldName_PrjVor(0, True)).Width = 80
        dgvProjekte.Columns(WDSucheSonst.SetSearchFieldName_PrjVor(1, True)).Width = 100
        dgvProjekte.Columns(WDSucheSonst.SetSearchFieldName_PrjVor(2, True)).Width = 250

        ' Assumes the table has at least 11 columns in Feldliste_Anzeige order; fewer columns
        ' would make Columns(i2) throw.
        For i2 As Integer = 0 To 10
            dgvProjekte.Columns(i2).HeaderText = WDSucheSonst.SetSearchFieldName_PrjVor(i2, False)
            dgvProjekte.Columns(i2).ReadOnly = True
        Next
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            ' If no row is current, CurrentRow is Nothing and this line throws. The Catch clears
            ' ReturnValue, and DialogResult stays unset, so the dialog stays open.
            If dgvProjekte.CurrentRow.Index < 0 Then
                ReturnValue = ""
                Exit Sub
            End If

            ReturnValue = dgvProjekte.Item("PrjNr", dgvProjekte.CurrentRow.Index).Value.ToString
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ReturnValue = ""
        End Try
    End Sub

    Private Sub btnShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnShow.Click
        Search()
    End Sub
    ''' <summary>
    ''' The checklist position equals the field index, because init adds the items in index order.
    ''' Example: if items 0 and 2 are checked, "a, c, " is trimmed by 2 characters to "a, c"; if
    ''' nothing is checked, the result is "".
    ''' </summary>
    Function Feldliste_SucheNach() As String
        Dim MyListe As String = ""

        If SucheNurStadtteil Then
            Feldliste_SucheNach = WDSucheSonst.SetSearchFieldName_PrjVor(3, True)
        Else
            With chklbSucheNach
                For i As Integer = 0 To .Items.Count - 1
                    If .GetItemChecked(i) = True Then
                        MyListe = MyListe & WDSucheSonst.SetSearchFieldName_PrjVor(i, True) & ", "
                    End If
                Next
            End With
            If MyListe.Length > 0 Then
                Feldliste_SucheNach = MyListe.Substring(0, MyListe.Length - 2)
            Else
                Feldliste_SucheNach = ""
            End If
        End If

    End Function
    Private Sub frmProjektSuche_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LoadCompleted = True
    End Sub

    ''' <summary>
    ''' Enter runs the same Search as the btnShow button.
    ''' </summary>
    Private Sub txtSuchbegriff_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtSuchbegriff.KeyUp
        If e.KeyCode = Keys.Enter Then
            Search()
        End If
    End Sub

    ''' <summary>
    ''' Joins all 11 True-form names and drops the final ", ", giving the column list for
    ''' GetDatenProjekt.
    ''' </summary>
    Function Feldliste_Anzeige() As String
        Dim MyListe As String = ""

        For i As Integer = 0 To 10
            MyListe = MyListe & WDSucheSonst.SetSearchFieldName_PrjVor(i, True) & ", "
        Next

        If MyListe.Length > 0 Then
            Feldliste_Anzeige = MyListe.Substring(0, MyListe.Length - 2)
        Else
            Feldliste_Anzeige = ""
        End If
    End Function
End Class
