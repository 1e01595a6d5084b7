/*
 * Plain data holders with no logic of their own: every member is a public auto-property.
 * Reference-typed members are marked nullable and may arrive as null, while the non-nullable value
 * types (Id, FirmenNr, IstIntern, IstVorlage, TimestampResult.DateTime) read as 0, false or
 * DateTime.MinValue when never set. Projek_Vormaske and Repara_Vormaske share the H… and B…
 * address members, but the repair mask has fewer of them. The classes are partial, so more members
 * of the same types can be declared in other files.
 */
namespace AbgleichVelvelor.Lib
{
    // DTOs of the cloud data server that ContainsAllApi.cs and Modelle.cs do not hold; their
    // properties carry the columns of the local tables of the same names (Copy.Convert maps by name).

    public partial class TimestampResult
    {
        /// <summary>
        /// The property has the same name as its type; inside the class the name still resolves to
        /// System.DateTime where a type is expected.
        /// </summary>
        public DateTime DateTime { get; set; }
    }

    public partial class Verzeichnisse
    {
        /// <summary>
        /// A long that is never null, so an unset record carries Id 0.
        /// </summary>
        public long Id { get; set; }
        /// <summary>
        /// The GUID is held as text rather than System.Guid, so its format is not checked here.
        /// </summary>
        public string? VerzeichnisGUID { get; set; }
        public int FirmenNr { get; set; }
        public string? AdresseKey { get; set; }
        public string? AuftragKey { get; set; }
        public string? HauptkategorieGUID { get; set; }
        public string? UnterkategorieGUID { get; set; }
        /// <summary>
        /// This holds a GUID in the same string form as VerzeichnisGUID, so comparing the two is an
        /// ordinary string comparison, which is case-sensitive.
        /// </summary>
        public string? ElternVerzeichnisGUID { get; set; }
        public string? OrdnerBezeichnung { get; set; }
    }

    public partial class Unterkategorien
    {
        public long Id { get; set; }
        public string? UnterkategorieGUID { get; set; }
        public string? Bezeichnung { get; set; }
        public string? CodexID { get; set; }
        public string? HauptkategorieGUID { get; set; }
        /// <summary>
        /// Assigning this property passes the array reference, so two objects given the same array
        /// share its bytes.
        /// </summary>
        public byte[]? Icon { get; set; }
        /// <summary>
        /// This is nullable, so null stays distinct from an order value of 0.
        /// </summary>
        public int? Reihenfolge { get; set; }
        /// <summary>
        /// Not nullable: an absent flag reads as false.
        /// </summary>
        public bool IstIntern { get; set; }
        public bool IstVorlage { get; set; }
    }

    public partial class Projek_Vormaske
    {
        public string? PrjNr { get; set; }
        public string? PrjSuchbegriff { get; set; }
        public string? PrjBezeichnung { get; set; }
        /// <summary>
        /// Both date members of this class are nullable and may be empty independently of the name
        /// members beside them.
        /// </summary>
        public DateTime? PrjEDatum { get; set; }
        public string? PrjEName { get; set; }
        public DateTime? PrjBDatum { get; set; }
        public string? PrjBName { get; set; }
        public string? Status { get; set; }
        public string? HNr { get; set; }
        public string? HAnrede { get; set; }
        public string? HName1 { get; set; }
        public string? HName2 { get; set; }
        public string? HName3 { get; set; }
        public string? HName4 { get; set; }
        /// <summary>
        /// The identifier contains "ß"; name-based matching only finds a column spelled exactly
        /// this way.
        /// </summary>
        public string? HStraße { get; set; }
        /// <summary>
        /// HNKZ, HTelefon2 and HMobil exist only here and not in Repara_Vormaske.
        /// </summary>
        public string? HNKZ { get; set; }
        public string? HPLZ { get; set; }
        public string? HOrt { get; set; }
        public string? HTelefon { get; set; }
        public string? HTelefon2 { get; set; }
        public string? HFax { get; set; }
        public string? HMobil { get; set; }
        public string? BNr { get; set; }
        public string? BAdresse { get; set; }
        /// <summary>
        /// The four address members from here down also have no counterpart in Repara_Vormaske.
        /// </summary>
        public string? AngebotAdresse { get; set; }
        public string? RechnungsAdresse { get; set; }
        public string? ArchAdresse { get; set; }
        public string? AufbestAdresse { get; set; }
    }

    public partial class Repara_Vormaske
    {
        public string? RepNr { get; set; }
        public string? RepSuchbegriff { get; set; }
        public string? RepBezeichnung { get; set; }
        /// <summary>
        /// This mirrors PrjEDatum in Projek_Vormaske, with the Rep prefix in place of Prj.
        /// </summary>
        public DateTime? RepEDatum { get; set; }
        public string? RepEName { get; set; }
        public DateTime? RepBDatum { get; set; }
        public string? RepBName { get; set; }
        public string? Status { get; set; }
        public string? HNr { get; set; }
        public string? HAnrede { get; set; }
        public string? HName1 { get; set; }
        public string? HName2 { get; set; }
        public string? HName3 { get; set; }
        public string? HName4 { get; set; }
        public string? HStraße { get; set; }
        public string? HPLZ { get; set; }
        public string? HOrt { get; set; }
        public string? HTelefon { get; set; }
        public string? HFax { get; set; }
        public string? BNr { get; set; }
        public string? BAdresse { get; set; }
    }
}
