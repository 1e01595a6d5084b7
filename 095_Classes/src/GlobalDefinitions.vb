''' <summary>
''' Holds shared string constants that name configuration parameters: company number, database type,
''' SQL server and credentials, module selection and demo mode.
''' </summary>
Public Class GlobalDefinitions

    Public Const ParaFirmenNr As String = "FirmenNr"
    Public Const ParaDBType As String = "DBType"
    Public Const ParaSQLServer As String = "SQLServer"
    Public Const ParaSQLUser As String = "SQLUser"
    Public Const ParaSQLPassword As String = "SQLPassword"
    Public Const ParaModulSelect As String = "ModulSelect"
    Public Const ParaDemoModus As String = "DemoModus"

End Class
