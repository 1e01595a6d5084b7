Imports System.IO
Imports System.Transactions
Imports Common.Classes
Imports Microsoft.Win32

Namespace Common.Classes.Transactions
Public Class TransactionScopeFactory

  Private Shared _TransactionScopesEnabled As Boolean?

  Public Shared Property TransactionScopesEnabled As Boolean
    Get
      ' The nullable caches the result. A failing lookup stores nothing, so the next read tries
      ' again and throws again.
      If Not _TransactionScopesEnabled.HasValue Then
        _TransactionScopesEnabled = GetTransactionScopesEnabled()
      End If

      Return _TransactionScopesEnabled
    End Get
    Set(value As Boolean)
      ' Setting the property before the first read skips the registry and file lookup entirely.
      _TransactionScopesEnabled = value
    End Set
  End Property

  Public Shared Function CreateScope() As ITransactionScope
    ' Complete must be called on the returned scope before Dispose, otherwise the transaction is
    ' rolled back.
    If TransactionScopesEnabled Then Return New ActiveTransactionScope(New TransactionScope())
    Return New InactiveTransactionScope
  End Function

  Private Shared Function GetTransactionScopesEnabled() As Boolean

    Dim strVelvelor As String = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
    If String.IsNullOrEmpty(strVelvelor) Then Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbCrLf & "HKLM\Software\Codex\Pfade\Velvelor")

    ' TrimEnd avoids a doubled backslash: "C:\X\" and "C:\X" both give "C:\X\calsavex.ini".
    Dim strPathCALSAVEX As String = strVelvelor.TrimEnd("\") & "\calsavex.ini"
    If Not File.Exists(strPathCALSAVEX) Then Throw New FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbCrLf & strPathCALSAVEX)

    Dim strDTC As String = IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", strPathCALSAVEX)

    ' Only the exact text "0" turns scopes off. Any other result, including an empty one, leaves
    ' them on.
    Return strDTC <> "0"

  End Function

End Class
End Namespace
