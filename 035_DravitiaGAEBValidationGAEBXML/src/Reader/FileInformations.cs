namespace Dravitia.GAEB.GAEBXML.Reader
{
    /// <summary>
    /// What the head of a GAEB XML file states: version, version date and data exchange phase.
    /// </summary>
    public class FileInformations
    {
        public GAEB_XML_Version VersionOfFile { get; set; }

        public GAEB_XML_VersionDate VersionDateOfFile { get; set; }

        public GAEB_XML_DataExchangePhase DataExchangePhaseOfFile { get; set; }
    }

    public enum GAEB_XML_Version
    {
        Unknown,
        V2_0,
        V2_1,
        V3_0beta,
        V3_0,
        V3_1,
        V3_2,
        V3_3,
    }

    public enum GAEB_XML_VersionDate
    {
        Unknown,
        Y2004_07,
        Y2004_08,
        Y2007_06,
        Y2009_12,
        Y2010_09,
        Y2012_01,
        Y2013_10,
        Y2014_03,
        Y2018_11,
        Y2019_05,
    }

    /// <summary>
    /// Data exchange phases (DA); the name without "DP", "_" read as ".", is the phase as GAEB writes it (DP50_1 = 50.1).
    /// </summary>
    public enum GAEB_XML_DataExchangePhase
    {
        Unknown,
        DP31,
        DP50,
        DP50_1,
        DP50_2,
        DP51,
        DP51_1,
        DP51_2,
        DP52,
        DP61,
        DP80,
        DP81,
        DP82,
        DP83,
        DP83Z,
        DP84,
        DP84P,
        DP84Z,
        DP85,
        DP86,
        DP86ZE,
        DP86ZR,
        DP87,
        DP89,
        DP93,
        DP94,
        DP96,
        DP97,
        DP98,
        DP99,
    }
}
