Imports Common.VB.Classes

Namespace Classes
    ''' <summary>
    ''' Settings of WinReport: the Velvelor folder (HKLM\Software\Codex\Pfade "Velvelor", without a trailing "\"), below it
    ''' Listen\cdformula.&lt;FirmenNr&gt; and ..\WinReport\ReportFiles, and whether print preview opens the designer instead.
    ''' </summary>
    Public Class AppSettings

        Private Shared _Instance As AppSettings

        Public Shared ReadOnly Property Instance As AppSettings
            Get
                If IsNothing(_Instance) Then _Instance = New AppSettings
                Return _Instance
            End Get
        End Property

        Public Property VelvelorPath As String = If(New InstallInfo().GetVelvelorPathServer(), "").TrimEnd("\"c)

        Public Property DesignModeAlways As Boolean

    End Class
End Namespace
