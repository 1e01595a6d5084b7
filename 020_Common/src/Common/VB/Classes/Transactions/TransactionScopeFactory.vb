' Hands out ITransactionScope objects, so callers use the same Complete/Dispose pattern whether or
' not real transactions are wanted. That choice is made once, on first use, from an ini setting
' and is cached in a shared nullable field.
Imports System.Transactions

Namespace Common.VB.Classes.Transactions
    Public Class TransactionScopeFactory

#Region " Fields "

        Private Shared _TransactionScopesEnabled As Boolean?

#End Region 'Fields

#Region " Properties "

        ''' <summary>
        ''' Assigning a value overrides the file setting and skips reading the registry and the ini
        ''' file.
        ''' </summary>
        Public Shared Property TransactionScopesEnabled() As Boolean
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

#End Region 'Properties

#Region " Methods "

        Public Shared Function CreateScope() As ITransactionScope
            Dim scope As ITransactionScope
            If TransactionScopesEnabled Then
                ' The default TransactionScope joins an ambient transaction or starts a new one.
                ' The other branch returns an object whose Complete and Dispose do nothing.
                scope = New ActiveTransactionScope(New TransactionScope())
            Else
                scope = New InactiveTransactionScope()
            End If
            Return scope
        End Function

        ''' <summary>
        ''' Throws if the registry path or calsavex.ini is missing. Only a DTC value of exactly "0"
        ''' disables scopes; an absent key ("") enables them.
        ''' </summary>
        Private Shared Function GetTransactionScopesEnabled() As Boolean
            Dim strVelvelorPath As String, strIniFilePath As String
            Const cnpEnabledValue As String = "0"

            strVelvelorPath = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
            If String.IsNullOrEmpty(strVelvelorPath) Then Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbCrLf & "HKLM\Software\Codex\Pfade\Velvelor")
            ' TrimEnd avoids a doubled separator, so both "D:\X\" and "D:\X" give
            ' "D:\X\calsavex.ini".
            strIniFilePath = strVelvelorPath.TrimEnd("\") & "\calsavex.ini"
            If Not System.IO.File.Exists(strIniFilePath) Then Throw New System.IO.FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbCrLf & strIniFilePath)
            Return (IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", strIniFilePath) <> cnpEnabledValue)
        End Function

#End Region 'Methods

    End Class
End Namespace
