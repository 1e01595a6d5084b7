' Hands out ITransactionScope objects that either wrap a real TransactionScope or do nothing,
' depending on a shared switch. The switch is read lazily from an ini file whose folder is taken
' from a 32-bit HKLM registry value. It can also be set directly, which skips that lookup.
Imports System.IO
Imports Common.Classes

Namespace Common.Classes.Transactions


''' <summary>
''' Factory-Klasse zum anlegen eines scopes
''' </summary>
''' <remarks></remarks>
Public Class TransactionScopeFactory

#Region "Variablen"

    ''' <summary>
    ''' Nothing means the switch is not yet determined. Once it is set, by the setter or by the
    ''' first read, the value is kept for the life of the process.
    ''' </summary>
    Private Shared _TransactionScopesEnabled As Nullable(Of Boolean)

#End Region

#Region "Eigenschaften"

    Public Shared Property TransactionScopesEnabled() As Boolean
        Get
            If Not _TransactionScopesEnabled.HasValue Then
                ' If the lookup throws, the field stays empty, so the exception reaches the caller
                ' and the lookup runs again on the next read.
                _TransactionScopesEnabled = GetTransactionScopesEnabled()
            End If

            Return _TransactionScopesEnabled.Value
        End Get

        Set(ByVal value As Boolean)
            _TransactionScopesEnabled = value
        End Set
    End Property

#End Region


#Region "Methoden"

    ''' <summary>
    ''' Liefert einen aktiven oder inaktiven TransactionScope.
    ''' </summary>
    Public Shared Function CreateScope() As ITransactionScope
        If TransactionScopesEnabled Then
            ' A new TransactionScope with default options joins an existing ambient transaction or
            ' starts a new one. The caller owns the returned object and must dispose it, calling
            ' Complete first in order to commit.
            Return New ActiveTransactionScope(New System.Transactions.TransactionScope())
        End If

        Return New InactiveTransactionScope()
    End Function

#End Region


#Region "Private Shared Methoden"

    Private Shared Function GetTransactionScopesEnabled() As Boolean
        Dim strVelvelorPath As String = _
            RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Calvario\Pfade", "Velvelor", False)

        If String.IsNullOrEmpty(strVelvelorPath) Then
            Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbCrLf & _
                                "HKLM\Software\Calvario\Pfade\Velvelor")
        End If

        ' TrimEnd removes trailing backslashes, so a stored path with or without one gives exactly
        ' one separator before the file name.
        Dim strIniFilePath = strVelvelorPath.TrimEnd("\"c) & "\calsavex.ini"

        If Not File.Exists(strIniFilePath) Then _
            Throw New FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbCrLf & _
                                            strIniFilePath)

        Dim strDtc = IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", strIniFilePath)

        ' Any value other than exactly "0" enables transaction scopes.
        Return strDtc <> "0"
    End Function

#End Region

End Class


End Namespace
