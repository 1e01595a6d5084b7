/*
 * Reads calsavex.ini through a configuration root the caller builds and turns its entries into
 * typed values. Each getter reads the configuration again on every call, so nothing is cached.
 * GetSQLServerTyp combines SQLTyp and SQLServerBezeichnung to choose between Mobil and Server.
 */
using Microsoft.Extensions.Configuration;
using System.Collections.ObjectModel;

namespace AbgleichVelvelor.Console;

internal class CalsavexIniEntries
{
    private readonly IConfigurationRoot _config;

    public CalsavexIniEntries(IConfigurationRoot config)
    {
        _config = config;
    }

    /// <summary>
    /// Null when the key Sonstiges:AbgleichPC is absent. A value that is empty or holds only
    /// semicolons gives an empty list. Empty entries are dropped, so "PC1;;PC2" gives two names.
    /// </summary>
    public ReadOnlyCollection<string>? AbleichPCs
    {
        get
        {
            var ergString = _config["Sonstiges:AbgleichPC"];
            if (ergString != null)
            {
                var pcs = ergString.Split(';', StringSplitOptions.RemoveEmptyEntries);
                return new ReadOnlyCollection<string>(pcs);
            }
            return null;
        }
    }

    public string SQLTyp
    {
        get
        {
            return _config["Version:SQLTyp"] ?? "";
        }
    }

    public string SQLServerBezeichnung
    {
        get
        {
            return _config["Version:SQLServerBezeichnung"] ?? "";
        }
    }

    public int? GetBetaSyncVersion()
    {
        if (int.TryParse(_config["Beta:SyncVersion"], out int ergInt))
        {
            return ergInt;
        }
        return null;
    }

    /// <summary>
    /// SQLTyp is compared upper-cased, so "mobil" gives Mobil and "Server" gives Server. Any other
    /// SQLTyp, including empty, gives Mobil only when SQLServerBezeichnung upper-cases to
    /// "UNTERWEGS", and Server otherwise.
    /// </summary>
    public SQLServerTyp GetSQLServerTyp()
    {
        switch (SQLTyp.ToUpper())
        {
            case "MOBIL":
                return SQLServerTyp.Mobil;
            case "SERVER":
                return SQLServerTyp.Server;
            default:
                if(SQLServerBezeichnung.ToUpper() == "UNTERWEGS")
                {
                    return SQLServerTyp.Mobil;
                }
                break;
        }
        return SQLServerTyp.Server;
    }
}
