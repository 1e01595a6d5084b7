namespace WinConfig.Models;

/// <summary>Top-level keys of the command line (VelvelorServerPath=…, FirmenNr=…).</summary>
public class CmdLineArgs
{
    public string VelvelorServerPath { get; set; } = "";
    public int FirmenNr { get; set; }
}

/// <summary>Section [Version] of calsavex.ini.</summary>
public class CalsavexIniSectionVersion
{
    public string SqlServer { get; set; } = "";
    public string SqlUser { get; set; } = "";
    public string SqlPasswort { get; set; } = "";
    public string SqlDokuPath { get; set; } = "";
}

public class SqlServerSettings
{
    public string SqlServer { get; set; } = "";
    public string SqlUser { get; set; } = "";
    public string SqlPasswort { get; set; } = "";
}

public class PathSettings
{
    public string DokuPath { get; set; } = "";
    public string VelvelorServerPath { get; set; } = "";
}

/// <summary>The settings of one WinConfig run: paths, SQL Server and the company (mandant) it was started for.</summary>
public class AppConfig(PathSettings pathSettings, SqlServerSettings sqlServerSettings)
{
    public PathSettings PathSettings { get; } = pathSettings;
    public SqlServerSettings SqlServerSettings { get; } = sqlServerSettings;
    public int FirmenNr { get; set; }
}
