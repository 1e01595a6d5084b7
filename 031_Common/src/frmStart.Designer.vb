<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStart
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.txtVelvelorPfad = New System.Windows.Forms.TextBox()
        Me.lblVelvelorPfad = New System.Windows.Forms.Label()
        Me.chkKunden = New System.Windows.Forms.CheckBox()
        Me.txtKundenNr = New System.Windows.Forms.TextBox()
        Me.chkAlleKategorien = New System.Windows.Forms.CheckBox()
        Me.txtSQLServer = New System.Windows.Forms.TextBox()
        Me.txtSQLUser = New System.Windows.Forms.TextBox()
        Me.txtmskSQLPasswort = New System.Windows.Forms.MaskedTextBox()
        Me.lblSQLServer = New System.Windows.Forms.Label()
        Me.lblSQLUser = New System.Windows.Forms.Label()
        Me.lblSQLPasswort = New System.Windows.Forms.Label()
        Me.cmbFirma = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSucheKundeNr = New System.Windows.Forms.Button()
        Me.lblDokuPfad = New System.Windows.Forms.Label()
        Me.txtDokuPfad = New System.Windows.Forms.TextBox()
        Me.lblEinzelKunde = New System.Windows.Forms.Label()
        Me.progBarFolderProgress = New System.Windows.Forms.ProgressBar()
        Me.lblEinzelLieferant = New System.Windows.Forms.Label()
        Me.btnSucheLieferant = New System.Windows.Forms.Button()
        Me.txtLieferantNr = New System.Windows.Forms.TextBox()
        Me.chkLieferanten = New System.Windows.Forms.CheckBox()
        Me.lblAbZeitraum = New System.Windows.Forms.Label()
        Me.dtpUebernahmeAb = New System.Windows.Forms.DateTimePicker()
        Me.chkAbZeitraum = New System.Windows.Forms.CheckBox()
        Me.lblEinzelInteressent = New System.Windows.Forms.Label()
        Me.btnSucheInteressent = New System.Windows.Forms.Button()
        Me.txtInteressentNr = New System.Windows.Forms.TextBox()
        Me.chkInteressenten = New System.Windows.Forms.CheckBox()
        Me.lblEinzelArchitekt = New System.Windows.Forms.Label()
        Me.btnSucheArchitekt = New System.Windows.Forms.Button()
        Me.txtArchitektNr = New System.Windows.Forms.TextBox()
        Me.chkArchitekten = New System.Windows.Forms.CheckBox()
        Me.lblEinzelSonstige = New System.Windows.Forms.Label()
        Me.btnSucheSonstige = New System.Windows.Forms.Button()
        Me.txtSonstigeNr = New System.Windows.Forms.TextBox()
        Me.chkSonstige = New System.Windows.Forms.CheckBox()
        Me.lblEinzelMitarbeiter = New System.Windows.Forms.Label()
        Me.btnSucheMitarbeiter = New System.Windows.Forms.Button()
        Me.txtMitarbeiterNr = New System.Windows.Forms.TextBox()
        Me.chkMitarbeiter = New System.Windows.Forms.CheckBox()
        Me.btnSucheVelvelorPFad = New System.Windows.Forms.Button()
        Me.btnSucheDokumentePfad = New System.Windows.Forms.Button()
        Me.btnEinstellungen = New System.Windows.Forms.Button()
        Me.lblFolderProgress = New System.Windows.Forms.Label()
        Me.chkOrdnerAnlegen = New System.Windows.Forms.CheckBox()
        Me.grpBereiche = New System.Windows.Forms.GroupBox()
        Me.chkAlleBereiche = New System.Windows.Forms.CheckBox()
        Me.grpKategorien = New System.Windows.Forms.GroupBox()
        Me.chkVorlagen = New System.Windows.Forms.CheckBox()
        Me.chkEigeneKategorien = New System.Windows.Forms.CheckBox()
        Me.chkProjektÜbersicht = New System.Windows.Forms.CheckBox()
        Me.chkEingangsrechnungen = New System.Windows.Forms.CheckBox()
        Me.chkBautagebuch = New System.Windows.Forms.CheckBox()
        Me.chkMail = New System.Windows.Forms.CheckBox()
        Me.chkBild = New System.Windows.Forms.CheckBox()
        Me.chkOPMahnung = New System.Windows.Forms.CheckBox()
        Me.chkSprachnotiz = New System.Windows.Forms.CheckBox()
        Me.chkTelefonnotiz = New System.Windows.Forms.CheckBox()
        Me.chkNotiz = New System.Windows.Forms.CheckBox()
        Me.chkBrief = New System.Windows.Forms.CheckBox()
        Me.chkDokuApp = New System.Windows.Forms.CheckBox()
        Me.chkBisZeitraum = New System.Windows.Forms.CheckBox()
        Me.dtpUebernahmeBis = New System.Windows.Forms.DateTimePicker()
        Me.lblBisZeitraum = New System.Windows.Forms.Label()
        Me.chkOcrTexterkennung = New System.Windows.Forms.CheckBox()
        Me.btnFehlerProtokoll = New System.Windows.Forms.Button()
        Me.btnLogDatei = New System.Windows.Forms.Button()
        Me.btnImportHistorie = New System.Windows.Forms.Button()
        Me.lblFileProgress = New System.Windows.Forms.Label()
        Me.progBarFileProgress = New System.Windows.Forms.ProgressBar()
        Me.grpBereiche.SuspendLayout()
        Me.grpKategorien.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(462, 558)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(109, 33)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Location = New System.Drawing.Point(580, 558)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(92, 33)
        Me.btnAbbrechen.TabIndex = 1
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'txtVelvelorPfad
        '
        Me.txtVelvelorPfad.Location = New System.Drawing.Point(138, 28)
        Me.txtVelvelorPfad.Name = "txtVelvelorPfad"
        Me.txtVelvelorPfad.Size = New System.Drawing.Size(349, 20)
        Me.txtVelvelorPfad.TabIndex = 2
        '
        'lblVelvelorPfad
        '
        Me.lblVelvelorPfad.AutoSize = True
        Me.lblVelvelorPfad.Location = New System.Drawing.Point(29, 31)
        Me.lblVelvelorPfad.Name = "lblVelvelorPfad"
        Me.lblVelvelorPfad.Size = New System.Drawing.Size(75, 13)
        Me.lblVelvelorPfad.TabIndex = 3
        Me.lblVelvelorPfad.Text = "Velvelor Pfad"
        '
        'chkKunden
        '
        Me.chkKunden.AutoSize = True
        Me.chkKunden.Checked = True
        Me.chkKunden.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkKunden.Location = New System.Drawing.Point(17, 53)
        Me.chkKunden.Name = "chkKunden"
        Me.chkKunden.Size = New System.Drawing.Size(102, 17)
        Me.chkKunden.TabIndex = 4
        Me.chkKunden.Text = "Bereich Kunden"
        Me.chkKunden.UseVisualStyleBackColor = True
        '
        'txtKundenNr
        '
        Me.txtKundenNr.Location = New System.Drawing.Point(262, 51)
        Me.txtKundenNr.MaxLength = 7
        Me.txtKundenNr.Name = "txtKundenNr"
        Me.txtKundenNr.Size = New System.Drawing.Size(102, 20)
        Me.txtKundenNr.TabIndex = 5
        '
        'chkAlleKategorien
        '
        Me.chkAlleKategorien.AutoSize = True
        Me.chkAlleKategorien.Checked = True
        Me.chkAlleKategorien.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAlleKategorien.Location = New System.Drawing.Point(12, 19)
        Me.chkAlleKategorien.Name = "chkAlleKategorien"
        Me.chkAlleKategorien.Size = New System.Drawing.Size(97, 17)
        Me.chkAlleKategorien.TabIndex = 8
        Me.chkAlleKategorien.Text = "Alle Kategorien"
        Me.chkAlleKategorien.UseVisualStyleBackColor = True
        '
        'txtSQLServer
        '
        Me.txtSQLServer.Location = New System.Drawing.Point(138, 109)
        Me.txtSQLServer.Name = "txtSQLServer"
        Me.txtSQLServer.Size = New System.Drawing.Size(140, 20)
        Me.txtSQLServer.TabIndex = 12
        '
        'txtSQLUser
        '
        Me.txtSQLUser.Location = New System.Drawing.Point(138, 135)
        Me.txtSQLUser.Name = "txtSQLUser"
        Me.txtSQLUser.Size = New System.Drawing.Size(140, 20)
        Me.txtSQLUser.TabIndex = 14
        '
        'txtmskSQLPasswort
        '
        Me.txtmskSQLPasswort.Location = New System.Drawing.Point(138, 161)
        Me.txtmskSQLPasswort.Name = "txtmskSQLPasswort"
        Me.txtmskSQLPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtmskSQLPasswort.Size = New System.Drawing.Size(140, 20)
        Me.txtmskSQLPasswort.TabIndex = 15
        Me.txtmskSQLPasswort.UseSystemPasswordChar = True
        '
        'lblSQLServer
        '
        Me.lblSQLServer.AutoSize = True
        Me.lblSQLServer.Location = New System.Drawing.Point(29, 112)
        Me.lblSQLServer.Name = "lblSQLServer"
        Me.lblSQLServer.Size = New System.Drawing.Size(62, 13)
        Me.lblSQLServer.TabIndex = 16
        Me.lblSQLServer.Text = "SQL-Server"
        '
        'lblSQLUser
        '
        Me.lblSQLUser.AutoSize = True
        Me.lblSQLUser.Location = New System.Drawing.Point(29, 138)
        Me.lblSQLUser.Name = "lblSQLUser"
        Me.lblSQLUser.Size = New System.Drawing.Size(56, 13)
        Me.lblSQLUser.TabIndex = 17
        Me.lblSQLUser.Text = "SQL-User:"
        '
        'lblSQLPasswort
        '
        Me.lblSQLPasswort.AutoSize = True
        Me.lblSQLPasswort.Location = New System.Drawing.Point(29, 164)
        Me.lblSQLPasswort.Name = "lblSQLPasswort"
        Me.lblSQLPasswort.Size = New System.Drawing.Size(77, 13)
        Me.lblSQLPasswort.TabIndex = 18
        Me.lblSQLPasswort.Text = "SQL-Passwort:"
        '
        'cmbFirma
        '
        Me.cmbFirma.DisplayMember = "Firmenname"
        Me.cmbFirma.FormattingEnabled = True
        Me.cmbFirma.Location = New System.Drawing.Point(354, 112)
        Me.cmbFirma.Name = "cmbFirma"
        Me.cmbFirma.Size = New System.Drawing.Size(133, 21)
        Me.cmbFirma.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(293, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Firma:"
        '
        'btnSucheKundeNr
        '
        Me.btnSucheKundeNr.Image = Global.My.Resources.Resources.suche_24
        Me.btnSucheKundeNr.Location = New System.Drawing.Point(370, 47)
        Me.btnSucheKundeNr.Name = "btnSucheKundeNr"
        Me.btnSucheKundeNr.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheKundeNr.TabIndex = 9
        Me.btnSucheKundeNr.UseVisualStyleBackColor = True
        '
        'lblDokuPfad
        '
        Me.lblDokuPfad.AutoSize = True
        Me.lblDokuPfad.Location = New System.Drawing.Point(29, 65)
        Me.lblDokuPfad.Name = "lblDokuPfad"
        Me.lblDokuPfad.Size = New System.Drawing.Size(107, 13)
        Me.lblDokuPfad.TabIndex = 21
        Me.lblDokuPfad.Text = "Dokumente-Pfad (alt)"
        '
        'txtDokuPfad
        '
        Me.txtDokuPfad.Location = New System.Drawing.Point(138, 62)
        Me.txtDokuPfad.Name = "txtDokuPfad"
        Me.txtDokuPfad.Size = New System.Drawing.Size(349, 20)
        Me.txtDokuPfad.TabIndex = 22
        '
        'lblEinzelKunde
        '
        Me.lblEinzelKunde.AutoSize = True
        Me.lblEinzelKunde.Location = New System.Drawing.Point(152, 54)
        Me.lblEinzelKunde.Name = "lblEinzelKunde"
        Me.lblEinzelKunde.Size = New System.Drawing.Size(86, 13)
        Me.lblEinzelKunde.TabIndex = 23
        Me.lblEinzelKunde.Text = "einzelner Kunde:"
        '
        'progBarFolderProgress
        '
        Me.progBarFolderProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.progBarFolderProgress.ForeColor = System.Drawing.Color.Red
        Me.progBarFolderProgress.Location = New System.Drawing.Point(0, 629)
        Me.progBarFolderProgress.Name = "progBarFolderProgress"
        Me.progBarFolderProgress.Size = New System.Drawing.Size(1184, 23)
        Me.progBarFolderProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.progBarFolderProgress.TabIndex = 24
        Me.progBarFolderProgress.Visible = False
        '
        'lblEinzelLieferant
        '
        Me.lblEinzelLieferant.AutoSize = True
        Me.lblEinzelLieferant.Location = New System.Drawing.Point(152, 122)
        Me.lblEinzelLieferant.Name = "lblEinzelLieferant"
        Me.lblEinzelLieferant.Size = New System.Drawing.Size(96, 13)
        Me.lblEinzelLieferant.TabIndex = 28
        Me.lblEinzelLieferant.Text = "einzelner Lieferant:"
        '
        'btnSucheLieferant
        '
        Me.btnSucheLieferant.Image = Global.My.Resources.Resources.suche_24
        Me.btnSucheLieferant.Location = New System.Drawing.Point(370, 115)
        Me.btnSucheLieferant.Name = "btnSucheLieferant"
        Me.btnSucheLieferant.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheLieferant.TabIndex = 27
        Me.btnSucheLieferant.UseVisualStyleBackColor = True
        '
        'txtLieferantNr
        '
        Me.txtLieferantNr.Location = New System.Drawing.Point(262, 119)
        Me.txtLieferantNr.MaxLength = 7
        Me.txtLieferantNr.Name = "txtLieferantNr"
        Me.txtLieferantNr.Size = New System.Drawing.Size(102, 20)
        Me.txtLieferantNr.TabIndex = 26
        '
        'chkLieferanten
        '
        Me.chkLieferanten.AutoSize = True
        Me.chkLieferanten.Checked = True
        Me.chkLieferanten.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLieferanten.Location = New System.Drawing.Point(17, 121)
        Me.chkLieferanten.Name = "chkLieferanten"
        Me.chkLieferanten.Size = New System.Drawing.Size(118, 17)
        Me.chkLieferanten.TabIndex = 25
        Me.chkLieferanten.Text = "Bereich Lieferanten"
        Me.chkLieferanten.UseVisualStyleBackColor = True
        '
        'lblAbZeitraum
        '
        Me.lblAbZeitraum.AutoSize = True
        Me.lblAbZeitraum.Location = New System.Drawing.Point(282, 191)
        Me.lblAbZeitraum.Name = "lblAbZeitraum"
        Me.lblAbZeitraum.Size = New System.Drawing.Size(66, 13)
        Me.lblAbZeitraum.TabIndex = 30
        Me.lblAbZeitraum.Text = "übernehmen"
        '
        'dtpUebernahmeAb
        '
        Me.dtpUebernahmeAb.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpUebernahmeAb.Location = New System.Drawing.Point(138, 187)
        Me.dtpUebernahmeAb.Name = "dtpUebernahmeAb"
        Me.dtpUebernahmeAb.Size = New System.Drawing.Size(138, 20)
        Me.dtpUebernahmeAb.TabIndex = 32
        '
        'chkAbZeitraum
        '
        Me.chkAbZeitraum.AutoSize = True
        Me.chkAbZeitraum.Location = New System.Drawing.Point(32, 190)
        Me.chkAbZeitraum.Name = "chkAbZeitraum"
        Me.chkAbZeitraum.Size = New System.Drawing.Size(102, 17)
        Me.chkAbZeitraum.TabIndex = 33
        Me.chkAbZeitraum.Text = "Dokumente ab: "
        Me.chkAbZeitraum.UseVisualStyleBackColor = True
        '
        'lblEinzelInteressent
        '
        Me.lblEinzelInteressent.AutoSize = True
        Me.lblEinzelInteressent.Location = New System.Drawing.Point(152, 88)
        Me.lblEinzelInteressent.Name = "lblEinzelInteressent"
        Me.lblEinzelInteressent.Size = New System.Drawing.Size(107, 13)
        Me.lblEinzelInteressent.TabIndex = 37
        Me.lblEinzelInteressent.Text = "einzelner Interessent:"
        '
        'btnSucheInteressent
        '
        Me.btnSucheInteressent.Image = Global.My.Resources.Resources.suche_24
        Me.btnSucheInteressent.Location = New System.Drawing.Point(370, 81)
        Me.btnSucheInteressent.Name = "btnSucheInteressent"
        Me.btnSucheInteressent.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheInteressent.TabIndex = 36
        Me.btnSucheInteressent.UseVisualStyleBackColor = True
        '
        'txtInteressentNr
        '
        Me.txtInteressentNr.Location = New System.Drawing.Point(262, 85)
        Me.txtInteressentNr.MaxLength = 7
        Me.txtInteressentNr.Name = "txtInteressentNr"
        Me.txtInteressentNr.Size = New System.Drawing.Size(102, 20)
        Me.txtInteressentNr.TabIndex = 35
        '
        'chkInteressenten
        '
        Me.chkInteressenten.AutoSize = True
        Me.chkInteressenten.Checked = True
        Me.chkInteressenten.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInteressenten.Location = New System.Drawing.Point(17, 87)
        Me.chkInteressenten.Name = "chkInteressenten"
        Me.chkInteressenten.Size = New System.Drawing.Size(129, 17)
        Me.chkInteressenten.TabIndex = 34
        Me.chkInteressenten.Text = "Bereich Interessenten"
        Me.chkInteressenten.UseVisualStyleBackColor = True
        '
        'lblEinzelArchitekt
        '
        Me.lblEinzelArchitekt.AutoSize = True
        Me.lblEinzelArchitekt.Location = New System.Drawing.Point(152, 156)
        Me.lblEinzelArchitekt.Name = "lblEinzelArchitekt"
        Me.lblEinzelArchitekt.Size = New System.Drawing.Size(97, 13)
        Me.lblEinzelArchitekt.TabIndex = 41
        Me.lblEinzelArchitekt.Text = "einzelner Architekt:"
        '
        'btnSucheArchitekt
        '
        Me.btnSucheArchitekt.Image = Global.My.Resources.Resources.suche_24
        Me.btnSucheArchitekt.Location = New System.Drawing.Point(370, 149)
        Me.btnSucheArchitekt.Name = "btnSucheArchitekt"
        Me.btnSucheArchitekt.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheArchitekt.TabIndex = 40
        Me.btnSucheArchitekt.UseVisualStyleBackColor = True
        '
        'txtArchitektNr
        '
        Me.txtArchitektNr.Location = New System.Drawing.Point(262, 153)
        Me.txtArchitektNr.MaxLength = 7
        Me.txtArchitektNr.Name = "txtArchitektNr"
        Me.txtArchitektNr.Size = New System.Drawing.Size(102, 20)
        Me.txtArchitektNr.TabIndex = 39
        '
        'chkArchitekten
        '
        Me.chkArchitekten.AutoSize = True
        Me.chkArchitekten.Checked = True
        Me.chkArchitekten.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkArchitekten.Location = New System.Drawing.Point(17, 155)
        Me.chkArchitekten.Name = "chkArchitekten"
        Me.chkArchitekten.Size = New System.Drawing.Size(119, 17)
        Me.chkArchitekten.TabIndex = 38
        Me.chkArchitekten.Text = "Bereich Architekten"
        Me.chkArchitekten.UseVisualStyleBackColor = True
        '
        'lblEinzelSonstige
        '
        Me.lblEinzelSonstige.AutoSize = True
        Me.lblEinzelSonstige.Location = New System.Drawing.Point(152, 190)
        Me.lblEinzelSonstige.Name = "lblEinzelSonstige"
        Me.lblEinzelSonstige.Size = New System.Drawing.Size(90, 13)
        Me.lblEinzelSonstige.TabIndex = 45
        Me.lblEinzelSonstige.Text = "einzelne Adresse:"
        '
        'btnSucheSonstige
        '
        Me.btnSucheSonstige.Image = Global.My.Resources.Resources.suche_24
        Me.btnSucheSonstige.Location = New System.Drawing.Point(370, 183)
        Me.btnSucheSonstige.Name = "btnSucheSonstige"
        Me.btnSucheSonstige.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheSonstige.TabIndex = 44
        Me.btnSucheSonstige.UseVisualStyleBackColor = True
        '
        'txtSonstigeNr
        '
        Me.txtSonstigeNr.Location = New System.Drawing.Point(262, 187)
        Me.txtSonstigeNr.MaxLength = 7
        Me.txtSonstigeNr.Name = "txtSonstigeNr"
        Me.txtSonstigeNr.Size = New System.Drawing.Size(102, 20)
        Me.txtSonstigeNr.TabIndex = 43
        '
        'chkSonstige
        '
        Me.chkSonstige.AutoSize = True
        Me.chkSonstige.Checked = True
        Me.chkSonstige.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSonstige.Location = New System.Drawing.Point(17, 189)
        Me.chkSonstige.Name = "chkSonstige"
        Me.chkSonstige.Size = New System.Drawing.Size(106, 17)
        Me.chkSonstige.TabIndex = 42
        Me.chkSonstige.Text = "Bereich Sonstige"
        Me.chkSonstige.UseVisualStyleBackColor = True
        '
        'lblEinzelMitarbeiter
        '
        Me.lblEinzelMitarbeiter.AutoSize = True
        Me.lblEinzelMitarbeiter.Location = New System.Drawing.Point(152, 224)
        Me.lblEinzelMitarbeiter.Name = "lblEinzelMitarbeiter"
        Me.lblEinzelMitarbeiter.Size = New System.Drawing.Size(104, 13)
        Me.lblEinzelMitarbeiter.TabIndex = 49
        Me.lblEinzelMitarbeiter.Text = "einzelner Mitarbeiter:"
        '
        'btnSucheMitarbeiter
        '
        Me.btnSucheMitarbeiter.Image = Global.My.Resources.Resources.suche_24
        Me.btnSucheMitarbeiter.Location = New System.Drawing.Point(370, 217)
        Me.btnSucheMitarbeiter.Name = "btnSucheMitarbeiter"
        Me.btnSucheMitarbeiter.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheMitarbeiter.TabIndex = 48
        Me.btnSucheMitarbeiter.UseVisualStyleBackColor = True
        Me.btnSucheMitarbeiter.Visible = False
        '
        'txtMitarbeiterNr
        '
        Me.txtMitarbeiterNr.Location = New System.Drawing.Point(262, 221)
        Me.txtMitarbeiterNr.MaxLength = 4
        Me.txtMitarbeiterNr.Name = "txtMitarbeiterNr"
        Me.txtMitarbeiterNr.Size = New System.Drawing.Size(102, 20)
        Me.txtMitarbeiterNr.TabIndex = 47
        '
        'chkMitarbeiter
        '
        Me.chkMitarbeiter.AutoSize = True
        Me.chkMitarbeiter.Checked = True
        Me.chkMitarbeiter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMitarbeiter.Location = New System.Drawing.Point(17, 223)
        Me.chkMitarbeiter.Name = "chkMitarbeiter"
        Me.chkMitarbeiter.Size = New System.Drawing.Size(114, 17)
        Me.chkMitarbeiter.TabIndex = 46
        Me.chkMitarbeiter.Text = "Bereich Mitarbeiter"
        Me.chkMitarbeiter.UseVisualStyleBackColor = True
        '
        'btnSucheVelvelorPFad
        '
        Me.btnSucheVelvelorPFad.Location = New System.Drawing.Point(493, 24)
        Me.btnSucheVelvelorPFad.Name = "btnSucheVelvelorPFad"
        Me.btnSucheVelvelorPFad.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheVelvelorPFad.TabIndex = 50
        Me.btnSucheVelvelorPFad.Text = "..."
        Me.btnSucheVelvelorPFad.UseVisualStyleBackColor = True
        '
        'btnSucheDokumentePfad
        '
        Me.btnSucheDokumentePfad.Location = New System.Drawing.Point(493, 58)
        Me.btnSucheDokumentePfad.Name = "btnSucheDokumentePfad"
        Me.btnSucheDokumentePfad.Size = New System.Drawing.Size(26, 26)
        Me.btnSucheDokumentePfad.TabIndex = 51
        Me.btnSucheDokumentePfad.Text = "..."
        Me.btnSucheDokumentePfad.UseVisualStyleBackColor = True
        '
        'btnEinstellungen
        '
        Me.btnEinstellungen.Location = New System.Drawing.Point(359, 153)
        Me.btnEinstellungen.Name = "btnEinstellungen"
        Me.btnEinstellungen.Size = New System.Drawing.Size(128, 25)
        Me.btnEinstellungen.TabIndex = 54
        Me.btnEinstellungen.Text = "Einstellungen ..."
        Me.btnEinstellungen.UseVisualStyleBackColor = True
        '
        'lblFolderProgress
        '
        Me.lblFolderProgress.AutoSize = True
        Me.lblFolderProgress.Location = New System.Drawing.Point(12, 544)
        Me.lblFolderProgress.Name = "lblFolderProgress"
        Me.lblFolderProgress.Size = New System.Drawing.Size(87, 13)
        Me.lblFolderProgress.TabIndex = 55
        Me.lblFolderProgress.Text = "lblFolderProgress"
        '
        'chkOrdnerAnlegen
        '
        Me.chkOrdnerAnlegen.AutoSize = True
        Me.chkOrdnerAnlegen.Checked = True
        Me.chkOrdnerAnlegen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOrdnerAnlegen.Location = New System.Drawing.Point(32, 236)
        Me.chkOrdnerAnlegen.Name = "chkOrdnerAnlegen"
        Me.chkOrdnerAnlegen.Size = New System.Drawing.Size(99, 17)
        Me.chkOrdnerAnlegen.TabIndex = 56
        Me.chkOrdnerAnlegen.Text = "Ordner anlegen"
        Me.chkOrdnerAnlegen.UseVisualStyleBackColor = True
        '
        'grpBereiche
        '
        Me.grpBereiche.Controls.Add(Me.chkAlleBereiche)
        Me.grpBereiche.Controls.Add(Me.chkKunden)
        Me.grpBereiche.Controls.Add(Me.txtKundenNr)
        Me.grpBereiche.Controls.Add(Me.btnSucheKundeNr)
        Me.grpBereiche.Controls.Add(Me.lblEinzelKunde)
        Me.grpBereiche.Controls.Add(Me.chkLieferanten)
        Me.grpBereiche.Controls.Add(Me.txtLieferantNr)
        Me.grpBereiche.Controls.Add(Me.btnSucheLieferant)
        Me.grpBereiche.Controls.Add(Me.lblEinzelLieferant)
        Me.grpBereiche.Controls.Add(Me.lblEinzelMitarbeiter)
        Me.grpBereiche.Controls.Add(Me.chkInteressenten)
        Me.grpBereiche.Controls.Add(Me.btnSucheMitarbeiter)
        Me.grpBereiche.Controls.Add(Me.txtInteressentNr)
        Me.grpBereiche.Controls.Add(Me.txtMitarbeiterNr)
        Me.grpBereiche.Controls.Add(Me.btnSucheInteressent)
        Me.grpBereiche.Controls.Add(Me.chkMitarbeiter)
        Me.grpBereiche.Controls.Add(Me.lblEinzelInteressent)
        Me.grpBereiche.Controls.Add(Me.lblEinzelSonstige)
        Me.grpBereiche.Controls.Add(Me.chkArchitekten)
        Me.grpBereiche.Controls.Add(Me.btnSucheSonstige)
        Me.grpBereiche.Controls.Add(Me.txtArchitektNr)
        Me.grpBereiche.Controls.Add(Me.txtSonstigeNr)
        Me.grpBereiche.Controls.Add(Me.btnSucheArchitekt)
        Me.grpBereiche.Controls.Add(Me.chkSonstige)
        Me.grpBereiche.Controls.Add(Me.lblEinzelArchitekt)
        Me.grpBereiche.Location = New System.Drawing.Point(15, 275)
        Me.grpBereiche.Name = "grpBereiche"
        Me.grpBereiche.Size = New System.Drawing.Size(415, 266)
        Me.grpBereiche.TabIndex = 57
        Me.grpBereiche.TabStop = False
        Me.grpBereiche.Text = "Bereiche:"
        '
        'chkAlleBereiche
        '
        Me.chkAlleBereiche.AutoSize = True
        Me.chkAlleBereiche.Checked = True
        Me.chkAlleBereiche.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAlleBereiche.Location = New System.Drawing.Point(17, 19)
        Me.chkAlleBereiche.Name = "chkAlleBereiche"
        Me.chkAlleBereiche.Size = New System.Drawing.Size(88, 17)
        Me.chkAlleBereiche.TabIndex = 50
        Me.chkAlleBereiche.Text = "Alle Bereiche"
        Me.chkAlleBereiche.UseVisualStyleBackColor = True
        '
        'grpKategorien
        '
        Me.grpKategorien.Controls.Add(Me.chkVorlagen)
        Me.grpKategorien.Controls.Add(Me.chkEigeneKategorien)
        Me.grpKategorien.Controls.Add(Me.chkProjektÜbersicht)
        Me.grpKategorien.Controls.Add(Me.chkEingangsrechnungen)
        Me.grpKategorien.Controls.Add(Me.chkBautagebuch)
        Me.grpKategorien.Controls.Add(Me.chkMail)
        Me.grpKategorien.Controls.Add(Me.chkBild)
        Me.grpKategorien.Controls.Add(Me.chkOPMahnung)
        Me.grpKategorien.Controls.Add(Me.chkSprachnotiz)
        Me.grpKategorien.Controls.Add(Me.chkTelefonnotiz)
        Me.grpKategorien.Controls.Add(Me.chkNotiz)
        Me.grpKategorien.Controls.Add(Me.chkBrief)
        Me.grpKategorien.Controls.Add(Me.chkAlleKategorien)
        Me.grpKategorien.Controls.Add(Me.chkDokuApp)
        Me.grpKategorien.Location = New System.Drawing.Point(452, 275)
        Me.grpKategorien.Name = "grpKategorien"
        Me.grpKategorien.Size = New System.Drawing.Size(220, 266)
        Me.grpKategorien.TabIndex = 58
        Me.grpKategorien.TabStop = False
        Me.grpKategorien.Text = "Kategorien"
        '
        'chkVorlagen
        '
        Me.chkVorlagen.AutoSize = True
        Me.chkVorlagen.Checked = True
        Me.chkVorlagen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVorlagen.Location = New System.Drawing.Point(12, 246)
        Me.chkVorlagen.Name = "chkVorlagen"
        Me.chkVorlagen.Size = New System.Drawing.Size(68, 17)
        Me.chkVorlagen.TabIndex = 64
        Me.chkVorlagen.Text = "Vorlagen"
        Me.chkVorlagen.UseVisualStyleBackColor = True
        '
        'chkEigeneKategorien
        '
        Me.chkEigeneKategorien.AutoSize = True
        Me.chkEigeneKategorien.Checked = True
        Me.chkEigeneKategorien.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEigeneKategorien.Location = New System.Drawing.Point(12, 229)
        Me.chkEigeneKategorien.Name = "chkEigeneKategorien"
        Me.chkEigeneKategorien.Size = New System.Drawing.Size(113, 17)
        Me.chkEigeneKategorien.TabIndex = 63
        Me.chkEigeneKategorien.Text = "Eigene Kategorien"
        Me.chkEigeneKategorien.UseVisualStyleBackColor = True
        '
        'chkProjektÜbersicht
        '
        Me.chkProjektÜbersicht.AutoSize = True
        Me.chkProjektÜbersicht.Checked = True
        Me.chkProjektÜbersicht.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProjektÜbersicht.Location = New System.Drawing.Point(12, 42)
        Me.chkProjektÜbersicht.Name = "chkProjektÜbersicht"
        Me.chkProjektÜbersicht.Size = New System.Drawing.Size(107, 17)
        Me.chkProjektÜbersicht.TabIndex = 62
        Me.chkProjektÜbersicht.Text = "Projekt-Übersicht"
        Me.chkProjektÜbersicht.UseVisualStyleBackColor = True
        '
        'chkEingangsrechnungen
        '
        Me.chkEingangsrechnungen.AutoSize = True
        Me.chkEingangsrechnungen.Checked = True
        Me.chkEingangsrechnungen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEingangsrechnungen.Location = New System.Drawing.Point(12, 212)
        Me.chkEingangsrechnungen.Name = "chkEingangsrechnungen"
        Me.chkEingangsrechnungen.Size = New System.Drawing.Size(127, 17)
        Me.chkEingangsrechnungen.TabIndex = 61
        Me.chkEingangsrechnungen.Text = "Eingangsrechnungen"
        Me.chkEingangsrechnungen.UseVisualStyleBackColor = True
        '
        'chkBautagebuch
        '
        Me.chkBautagebuch.AutoSize = True
        Me.chkBautagebuch.Checked = True
        Me.chkBautagebuch.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBautagebuch.Location = New System.Drawing.Point(12, 178)
        Me.chkBautagebuch.Name = "chkBautagebuch"
        Me.chkBautagebuch.Size = New System.Drawing.Size(90, 17)
        Me.chkBautagebuch.TabIndex = 60
        Me.chkBautagebuch.Text = "Bautagebuch"
        Me.chkBautagebuch.UseVisualStyleBackColor = True
        '
        'chkMail
        '
        Me.chkMail.AutoSize = True
        Me.chkMail.Checked = True
        Me.chkMail.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMail.Location = New System.Drawing.Point(12, 144)
        Me.chkMail.Name = "chkMail"
        Me.chkMail.Size = New System.Drawing.Size(45, 17)
        Me.chkMail.TabIndex = 59
        Me.chkMail.Text = "Mail"
        Me.chkMail.UseVisualStyleBackColor = True
        '
        'chkBild
        '
        Me.chkBild.AutoSize = True
        Me.chkBild.Checked = True
        Me.chkBild.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBild.Location = New System.Drawing.Point(12, 127)
        Me.chkBild.Name = "chkBild"
        Me.chkBild.Size = New System.Drawing.Size(43, 17)
        Me.chkBild.TabIndex = 58
        Me.chkBild.Text = "Bild"
        Me.chkBild.UseVisualStyleBackColor = True
        '
        'chkOPMahnung
        '
        Me.chkOPMahnung.AutoSize = True
        Me.chkOPMahnung.Checked = True
        Me.chkOPMahnung.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOPMahnung.Location = New System.Drawing.Point(12, 110)
        Me.chkOPMahnung.Name = "chkOPMahnung"
        Me.chkOPMahnung.Size = New System.Drawing.Size(89, 17)
        Me.chkOPMahnung.TabIndex = 57
        Me.chkOPMahnung.Text = "OP-Mahnung"
        Me.chkOPMahnung.UseVisualStyleBackColor = True
        '
        'chkSprachnotiz
        '
        Me.chkSprachnotiz.AutoSize = True
        Me.chkSprachnotiz.Checked = True
        Me.chkSprachnotiz.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSprachnotiz.Location = New System.Drawing.Point(12, 93)
        Me.chkSprachnotiz.Name = "chkSprachnotiz"
        Me.chkSprachnotiz.Size = New System.Drawing.Size(82, 17)
        Me.chkSprachnotiz.TabIndex = 56
        Me.chkSprachnotiz.Text = "Sprachnotiz"
        Me.chkSprachnotiz.UseVisualStyleBackColor = True
        '
        'chkTelefonnotiz
        '
        Me.chkTelefonnotiz.AutoSize = True
        Me.chkTelefonnotiz.Checked = True
        Me.chkTelefonnotiz.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTelefonnotiz.Location = New System.Drawing.Point(12, 76)
        Me.chkTelefonnotiz.Name = "chkTelefonnotiz"
        Me.chkTelefonnotiz.Size = New System.Drawing.Size(84, 17)
        Me.chkTelefonnotiz.TabIndex = 55
        Me.chkTelefonnotiz.Text = "Telefonnotiz"
        Me.chkTelefonnotiz.UseVisualStyleBackColor = True
        '
        'chkNotiz
        '
        Me.chkNotiz.AutoSize = True
        Me.chkNotiz.Checked = True
        Me.chkNotiz.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNotiz.Location = New System.Drawing.Point(12, 59)
        Me.chkNotiz.Name = "chkNotiz"
        Me.chkNotiz.Size = New System.Drawing.Size(200, 17)
        Me.chkNotiz.TabIndex = 54
        Me.chkNotiz.Text = "Notiz (WinJournal / OneNote Add-In)"
        Me.chkNotiz.UseVisualStyleBackColor = True
        '
        'chkBrief
        '
        Me.chkBrief.AutoSize = True
        Me.chkBrief.Checked = True
        Me.chkBrief.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBrief.Location = New System.Drawing.Point(12, 161)
        Me.chkBrief.Name = "chkBrief"
        Me.chkBrief.Size = New System.Drawing.Size(47, 17)
        Me.chkBrief.TabIndex = 52
        Me.chkBrief.Text = "Brief"
        Me.chkBrief.UseVisualStyleBackColor = True
        '
        'chkDokuApp
        '
        Me.chkDokuApp.AutoSize = True
        Me.chkDokuApp.Checked = True
        Me.chkDokuApp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDokuApp.Location = New System.Drawing.Point(12, 195)
        Me.chkDokuApp.Name = "chkDokuApp"
        Me.chkDokuApp.Size = New System.Drawing.Size(149, 17)
        Me.chkDokuApp.TabIndex = 53
        Me.chkDokuApp.Text = "Dokumente aus DokuApp"
        Me.chkDokuApp.UseVisualStyleBackColor = True
        '
        'chkBisZeitraum
        '
        Me.chkBisZeitraum.AutoSize = True
        Me.chkBisZeitraum.Location = New System.Drawing.Point(32, 213)
        Me.chkBisZeitraum.Name = "chkBisZeitraum"
        Me.chkBisZeitraum.Size = New System.Drawing.Size(103, 17)
        Me.chkBisZeitraum.TabIndex = 59
        Me.chkBisZeitraum.Text = "Dokumente bis: "
        Me.chkBisZeitraum.UseVisualStyleBackColor = True
        '
        'dtpUebernahmeBis
        '
        Me.dtpUebernahmeBis.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpUebernahmeBis.Location = New System.Drawing.Point(138, 213)
        Me.dtpUebernahmeBis.Name = "dtpUebernahmeBis"
        Me.dtpUebernahmeBis.Size = New System.Drawing.Size(138, 20)
        Me.dtpUebernahmeBis.TabIndex = 60
        '
        'lblBisZeitraum
        '
        Me.lblBisZeitraum.AutoSize = True
        Me.lblBisZeitraum.Location = New System.Drawing.Point(282, 217)
        Me.lblBisZeitraum.Name = "lblBisZeitraum"
        Me.lblBisZeitraum.Size = New System.Drawing.Size(66, 13)
        Me.lblBisZeitraum.TabIndex = 61
        Me.lblBisZeitraum.Text = "übernehmen"
        '
        'chkOcrTexterkennung
        '
        Me.chkOcrTexterkennung.AutoSize = True
        Me.chkOcrTexterkennung.Checked = True
        Me.chkOcrTexterkennung.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOcrTexterkennung.Location = New System.Drawing.Point(32, 259)
        Me.chkOcrTexterkennung.Name = "chkOcrTexterkennung"
        Me.chkOcrTexterkennung.Size = New System.Drawing.Size(124, 17)
        Me.chkOcrTexterkennung.TabIndex = 62
        Me.chkOcrTexterkennung.Text = "OCR Texterkennung"
        Me.chkOcrTexterkennung.UseVisualStyleBackColor = True
        '
        'btnFehlerProtokoll
        '
        Me.btnFehlerProtokoll.Location = New System.Drawing.Point(544, 214)
        Me.btnFehlerProtokoll.Name = "btnFehlerProtokoll"
        Me.btnFehlerProtokoll.Size = New System.Drawing.Size(128, 25)
        Me.btnFehlerProtokoll.TabIndex = 63
        Me.btnFehlerProtokoll.Text = "Fehler-Protokoll ..."
        Me.btnFehlerProtokoll.UseVisualStyleBackColor = True
        '
        'btnLogDatei
        '
        Me.btnLogDatei.Location = New System.Drawing.Point(544, 183)
        Me.btnLogDatei.Name = "btnLogDatei"
        Me.btnLogDatei.Size = New System.Drawing.Size(128, 25)
        Me.btnLogDatei.TabIndex = 64
        Me.btnLogDatei.Text = "Log-Datei ..."
        Me.btnLogDatei.UseVisualStyleBackColor = True
        '
        'btnImportHistorie
        '
        Me.btnImportHistorie.Location = New System.Drawing.Point(544, 153)
        Me.btnImportHistorie.Name = "btnImportHistorie"
        Me.btnImportHistorie.Size = New System.Drawing.Size(128, 25)
        Me.btnImportHistorie.TabIndex = 65
        Me.btnImportHistorie.Text = "Import-Historie"
        Me.btnImportHistorie.UseVisualStyleBackColor = True
        '
        'lblFileProgress
        '
        Me.lblFileProgress.AutoSize = True
        Me.lblFileProgress.Location = New System.Drawing.Point(12, 608)
        Me.lblFileProgress.Name = "lblFileProgress"
        Me.lblFileProgress.Size = New System.Drawing.Size(74, 13)
        Me.lblFileProgress.TabIndex = 66
        Me.lblFileProgress.Text = "lblFileProgress"
        Me.lblFileProgress.Visible = False
        '
        'progBarFileProgress
        '
        Me.progBarFileProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.progBarFileProgress.Location = New System.Drawing.Point(0, 624)
        Me.progBarFileProgress.Name = "progBarFileProgress"
        Me.progBarFileProgress.Size = New System.Drawing.Size(1184, 5)
        Me.progBarFileProgress.TabIndex = 67
        '
        'frmStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 652)
        Me.Controls.Add(Me.progBarFileProgress)
        Me.Controls.Add(Me.lblFileProgress)
        Me.Controls.Add(Me.btnImportHistorie)
        Me.Controls.Add(Me.btnLogDatei)
        Me.Controls.Add(Me.btnFehlerProtokoll)
        Me.Controls.Add(Me.chkOcrTexterkennung)
        Me.Controls.Add(Me.lblBisZeitraum)
        Me.Controls.Add(Me.dtpUebernahmeBis)
        Me.Controls.Add(Me.chkBisZeitraum)
        Me.Controls.Add(Me.grpKategorien)
        Me.Controls.Add(Me.grpBereiche)
        Me.Controls.Add(Me.chkOrdnerAnlegen)
        Me.Controls.Add(Me.lblFolderProgress)
        Me.Controls.Add(Me.btnEinstellungen)
        Me.Controls.Add(Me.btnSucheDokumentePfad)
        Me.Controls.Add(Me.btnSucheVelvelorPFad)
        Me.Controls.Add(Me.chkAbZeitraum)
        Me.Controls.Add(Me.dtpUebernahmeAb)
        Me.Controls.Add(Me.lblAbZeitraum)
        Me.Controls.Add(Me.progBarFolderProgress)
        Me.Controls.Add(Me.txtDokuPfad)
        Me.Controls.Add(Me.lblDokuPfad)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbFirma)
        Me.Controls.Add(Me.lblSQLPasswort)
        Me.Controls.Add(Me.lblSQLUser)
        Me.Controls.Add(Me.lblSQLServer)
        Me.Controls.Add(Me.txtmskSQLPasswort)
        Me.Controls.Add(Me.txtSQLUser)
        Me.Controls.Add(Me.txtSQLServer)
        Me.Controls.Add(Me.lblVelvelorPfad)
        Me.Controls.Add(Me.txtVelvelorPfad)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnStart)
        Me.Name = "frmStart"
        Me.Text = "Update WinArchivDMS"
        Me.grpBereiche.ResumeLayout(False)
        Me.grpBereiche.PerformLayout()
        Me.grpKategorien.ResumeLayout(False)
        Me.grpKategorien.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As Button
    Friend WithEvents btnAbbrechen As Button
    Friend WithEvents txtVelvelorPfad As TextBox
    Friend WithEvents lblVelvelorPfad As Label
    Friend WithEvents chkKunden As CheckBox
    Friend WithEvents txtKundenNr As TextBox
    Friend WithEvents chkAlleKategorien As CheckBox
    Friend WithEvents btnSucheKundeNr As Button
    Friend WithEvents txtSQLServer As TextBox
    Friend WithEvents txtSQLUser As TextBox
    Friend WithEvents txtmskSQLPasswort As MaskedTextBox
    Friend WithEvents lblSQLServer As Label
    Friend WithEvents lblSQLUser As Label
    Friend WithEvents lblSQLPasswort As Label
    Friend WithEvents cmbFirma As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents lblDokuPfad As Label
    Friend WithEvents txtDokuPfad As TextBox
    Friend WithEvents lblEinzelKunde As Label
    Friend WithEvents progBarFolderProgress As ProgressBar
    Friend WithEvents lblEinzelLieferant As Label
    Friend WithEvents btnSucheLieferant As Button
    Friend WithEvents txtLieferantNr As TextBox
    Friend WithEvents chkLieferanten As CheckBox
    Friend WithEvents lblAbZeitraum As Label
    Friend WithEvents dtpUebernahmeAb As DateTimePicker
    Friend WithEvents chkAbZeitraum As CheckBox
    Friend WithEvents lblEinzelInteressent As Label
    Friend WithEvents btnSucheInteressent As Button
    Friend WithEvents txtInteressentNr As TextBox
    Friend WithEvents chkInteressenten As CheckBox
    Friend WithEvents lblEinzelArchitekt As Label
    Friend WithEvents btnSucheArchitekt As Button
    Friend WithEvents txtArchitektNr As TextBox
    Friend WithEvents chkArchitekten As CheckBox
    Friend WithEvents lblEinzelSonstige As Label
    Friend WithEvents btnSucheSonstige As Button
    Friend WithEvents txtSonstigeNr As TextBox
    Friend WithEvents chkSonstige As CheckBox
    Friend WithEvents lblEinzelMitarbeiter As Label
    Friend WithEvents btnSucheMitarbeiter As Button
    Friend WithEvents txtMitarbeiterNr As TextBox
    Friend WithEvents chkMitarbeiter As CheckBox
    Friend WithEvents btnSucheVelvelorPFad As Button
    Friend WithEvents btnSucheDokumentePfad As Button
    Friend WithEvents btnEinstellungen As Button
    Friend WithEvents lblFolderProgress As Label
    Friend WithEvents chkOrdnerAnlegen As CheckBox
    Friend WithEvents grpBereiche As GroupBox
    Friend WithEvents chkAlleBereiche As CheckBox
    Friend WithEvents grpKategorien As GroupBox
    Friend WithEvents chkEigeneKategorien As CheckBox
    Friend WithEvents chkProjektÜbersicht As CheckBox
    Friend WithEvents chkEingangsrechnungen As CheckBox
    Friend WithEvents chkBautagebuch As CheckBox
    Friend WithEvents chkMail As CheckBox
    Friend WithEvents chkBild As CheckBox
    Friend WithEvents chkOPMahnung As CheckBox
    Friend WithEvents chkSprachnotiz As CheckBox
    Friend WithEvents chkTelefonnotiz As CheckBox
    Friend WithEvents chkNotiz As CheckBox
    Friend WithEvents chkBrief As CheckBox
    Friend WithEvents chkDokuApp As CheckBox
    Friend WithEvents chkBisZeitraum As CheckBox
    Friend WithEvents dtpUebernahmeBis As DateTimePicker
    Friend WithEvents lblBisZeitraum As Label
    Friend WithEvents chkOcrTexterkennung As CheckBox
    Friend WithEvents btnFehlerProtokoll As Button
    Friend WithEvents btnLogDatei As Button
    Friend WithEvents btnImportHistorie As Button
    Friend WithEvents chkVorlagen As CheckBox
    Friend WithEvents lblFileProgress As Label
    Friend WithEvents progBarFileProgress As ProgressBar
End Class
