Imports Common.VB.Classes

Namespace Common.VB.Classes
Public Class DataAccessFactory

  Private Shared _VelvelorPathServer As String = Nothing
  Private Shared ReadOnly Property VelvelorPathServer As String
    Get
      If IsNothing(DataAccessFactory._VelvelorPathServer) Then
        ' The path is read from the registry once and cached. A missing value becomes "", and a
        ' trailing backslash is trimmed so that appending "\Daten" or "\calsavex.ini" never yields a
        ' double separator.
        DataAccessFactory._VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
        DataAccessFactory._VelvelorPathServer = If(DataAccessFactory._VelvelorPathServer, "").TrimEnd("\")
      End If
      Return DataAccessFactory._VelvelorPathServer
    End Get
  End Property

  Public Shared Function CreateDataAccess(pintFirmenNr As Integer) As DataAccess

    Dim da As DataAccess = New DataAccess With
              {
                .FirmenNr = pintFirmenNr,
                .DatabasePath = VelvelorPathServer + "\Daten",
                .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", VelvelorPathServer + "\calsavex.ini"),
                .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", VelvelorPathServer + "\calsavex.ini"),
                .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", VelvelorPathServer + "\calsavex.ini")
              }
    ' An empty or missing SQLServer entry selects Access; any other value selects SQL Server.
    da.DBType = If(String.IsNullOrEmpty(da.Server), DataAccess.EnumDBType.Access, DataAccess.EnumDBType.SQLSERVER)

    Return da
  End Function

End Class
End Namespace
