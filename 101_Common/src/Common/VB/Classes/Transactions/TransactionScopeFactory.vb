' Hands out ITransactionScope objects: an ActiveTransactionScope wrapping a new
' System.Transactions scope when the switch is on, an InactiveTransactionScope otherwise. The
' switch is read once from the INI file found through a registry path and then kept in a shared
' field, unless code assigns it directly.
Imports System.Transactions

Namespace Common.VB.Classes.Transactions
''' <summary>
''' Chooses between a real transaction scope and a do-nothing scope, based on the DTC entry in
''' calsavex.ini.
''' </summary>
Public Class TransactionScopeFactory
    ''' <summary>
    ''' Nothing until first read or assignment; a read that throws leaves it Nothing, so the next
    ''' access tries again.
    ''' </summary>
    Private Shared _TransactionScopesEnabled As Boolean?

    Public Shared Property TransactionScopesEnabled As Boolean
        Get
            If Not _TransactionScopesEnabled.HasValue Then
                _TransactionScopesEnabled = GetTransactionScopesEnabled()
            End If
            Return _TransactionScopesEnabled.Value
        End Get
        Set(value As Boolean)
            _TransactionScopesEnabled = value
        End Set
    End Property

    Public Shared Function CreateScope() As ITransactionScope

        If TransactionScopesEnabled Then
            ' The default constructor uses TransactionScopeOption.Required, so inside an existing
            ' ambient transaction the new scope joins it.
            Return New ActiveTransactionScope(New TransactionScope())
        Else
            Return New InactiveTransactionScope()
        End If

    End Function

    Private Shared Function GetTransactionScopesEnabled() As Boolean
        Dim velvelordir = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor")

        If String.IsNullOrEmpty(velvelordir) Then
            Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & ControlChars.NewLine & "HKLM\Software\Codex\Pfade\Velvelor")
        End If

        Dim inifile = velvelordir.TrimEnd("\"c) & "\calsavex.ini"
        If Not IO.File.Exists(inifile) Then
            Throw New IO.FileNotFoundException("Folgende Datei wurde nicht gefunden:" & ControlChars.NewLine & inifile)
        End If

        Dim dtc = IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", inifile)
        ' Only "0" disables scopes: a missing DTC entry returns the empty default and enables
        ' them.
        Return dtc <> "0"
    End Function
End Class
End Namespace
