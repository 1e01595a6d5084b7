/*
 * Defines a discount record and a licence record, each as an interface plus a plain class that
 * implements it with the same auto-properties. CalvarioKundeRabatt ties a percentage to a customer
 * through CalvarioKundeGUID. AppLizenzen ties a licence count for one AppCode to KundeGuid. Both
 * have an optional AblaufDatum, which is null when no value is set.
 */
namespace Calvario.AdminServiceClient.Contract;

public interface ICalvarioKundeRabatt
{
    int Id { set; get; }

    string? CalvarioKundeRabattGUID { set; get; }

    string? CalvarioKundeGUID { set; get; }

    /// <summary>
    /// RabattProzent is an int, so only whole percentages can be stored.
    /// </summary>
    int RabattProzent { set; get; }

    string? Bearbeiter { set; get; }

    DateTime ErstellDatum { set; get; }

    DateTime? AblaufDatum { set; get; }
}

/// <summary>
/// Plain data holder for ICalvarioKundeRabatt, so callers can depend on the interface and receive
/// this class.
/// </summary>
public class CalvarioKundeRabatt : ICalvarioKundeRabatt
{
    public int Id { set; get; }
    public string? CalvarioKundeRabattGUID { set; get; }
    public string? CalvarioKundeGUID { set; get; }
    public int RabattProzent { set; get; }
    public string? Bearbeiter { set; get; }
    public DateTime ErstellDatum { set; get; }
    public DateTime? AblaufDatum { set; get; }
}

/// <summary>
/// AppLizenzenGuid is the key that AppLizenzenApproval.AppLizenzenGuid refers to, and the key that
/// the licence update methods of IAdminServiceClient take.
/// </summary>
public interface IAppLizenzen
{
    int Id { set; get; }

    string? AppLizenzenGuid { set; get; }

    string? KundeGuid { set; get; }

    string? AppCode { set; get; }

    int AnzahlLizenzen { set; get; }

    DateTime? AblaufDatum { set; get; }
}

public class AppLizenzen : IAppLizenzen
{
    public int Id { set; get; }
    public string? AppLizenzenGuid { set; get; }
    public string? KundeGuid { set; get; }
    public string? AppCode { set; get; }
    public int AnzahlLizenzen { set; get; }
    public DateTime? AblaufDatum { set; get; }
}
