// Dravitia.GAEB, the GAEB file library the Dravitia parts (023, 069, 097) build on; not in the repository, written from its callers.
using System.Xml.Serialization;

namespace Dravitia.GAEB
{
    /// <summary>
    /// The data exchange phase (DA / DP) a GAEB file states, e.g. X31 for a quantity determination.
    /// </summary>
    public enum GaebExchangePhase
    {
        Unknown = 0,
        X31 = 31,
        X80 = 80,
        X81 = 81,
        X82 = 82,
        X83 = 83,
        X84 = 84,
        X85 = 85,
        X86 = 86,
    }

    /// <summary>
    /// A read GAEB exchange file of any format.
    /// </summary>
    public abstract class GAEB_File
    {
        [XmlIgnore]
        public abstract GaebExchangePhase ExchangePhase { get; }
    }
}

namespace Dravitia.GAEB.GAEBXML
{
    /// <summary>
    /// A GAEB XML file: the root element of one schema version (tgGAEB of Schemas.V3_2.Y2013, V3_2_3, V3_3).
    /// </summary>
    public abstract class GAEB_File_XML : GAEB_File
    {
        /// <summary>
        /// Version and version date as the file states them, e.g. "3.2 - 2013-10".
        /// </summary>
        [XmlIgnore]
        public abstract string DetailedVersion { get; }

        /// <summary>
        /// The version part of the phase namespace, http://www.gaeb.de/GAEB_DA_XML/DA{phase}/{version}.
        /// </summary>
        [XmlIgnore]
        public abstract string NamespaceVersion { get; }

        /// <summary>
        /// The phase as it is written in the file (DP element), e.g. "31" or "83".
        /// </summary>
        [XmlIgnore]
        public abstract string DataPhase { get; }
    }
}
