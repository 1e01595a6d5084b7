/*
 * Collects the settings for an export of bill-of-quantities entries and translates them into
 * key-value request parameters. The format is fixed by the constructor, and the other options are
 * settable properties that ToParamList reads on each call. It emits a format entry first and then
 * only the options that apply to that format. Flags that are false are left out instead of being
 * sent as false. Each call builds a new list, so later property changes do not alter a list
 * already returned.
 */
using System;
using System.Runtime.Serialization.Json;

namespace Brineria.Ade.Api
{
    /// <summary>
    /// Optionen für den Export von Leistungsverzeichniseinträgen
    /// </summary>
    public class AdeExportOptions
    {
        /// <summary>
        /// These are the keys and values of the parameter list; the format values here are what
        /// ToParamList sends for each AdeExportFormat member.
        /// </summary>
        private const string mFormatName = "format";
        private const string mFormatValueBrineriaGaebXml = "brineria_gaebxml";
        private const string mFormatValueGaebXml = "gaebxml";
        private const string mFormatValueGaeb2000 = "gaeb2000";
        private const string mFormatValueGaeb90 = "gaeb90";
        private const string mFormatValueDatanorm = "datanorm5";
        private const string mFormatValueONorm = "onorm";
        private const string mFormatValueText = "text";
        private const string mFormatValuePdf = "pdf";
        private const string mFormatValueWord = "word";
        private const string mFormatValueWord97 = "word97";
        private const string mFormatValueExcel = "excel";
        private const string mFormatValueZip = "zip";

        /// <summary>
        /// Used only by the XmlDb case in ToParamList.
        /// </summary>
        [Obsolete("Altes XML-Format. Soll nicht mehr verwendet werden")]
        private const string mFormatValueXmlDb = "xmldb";

        /// <summary>
        /// Keys for the boolean options, which are only ever sent with the value "true".
        /// </summary>
        private const string mCompanyInfoName = "withcompanyinfo";
        private const string mAttachmentsName = "withattachments";
        private const string mEmbedPicturesName = "withembeddedpictures";
        private const string mStructureLimitationName = "structurelimitation";
        /// <summary>
        /// The Datanorm type and the GAEB phase share the key "type". They never collide, because
        /// ToParamList adds the phase only for GAEB formats and the Datanorm type only for
        /// Datanorm.
        /// </summary>
        private const string mDatanormExportTypeName = "type";
        private const string mDatanormExportTypeGroup = "group";
        private const string mDatanormExportTypeList = "list";
        private const string mExchangePhaseName = "type";
        /// <summary>
        /// Phase values are the bare phase numbers, so D82 is sent as type=82.
        /// </summary>
        private const string mExchangePhaseD80 = "80";
        private const string mExchangePhaseD81 = "81";
        private const string mExchangePhaseD82 = "82";
        private const string mExchangePhaseD83 = "83";

        /// <summary>
        /// Konstruktor mit benötigtem Exportformat
        /// </summary>
        /// <param name="format">Exportformat</param>
        public AdeExportOptions(AdeExportFormat format)
        {
            // No check is made on format here; a value outside the enum is accepted and handled as
            // GaebXml by ToParamList.
            Format = format;
        }

        /// <summary>
        /// Das Exportformat
        /// </summary>
        public AdeExportFormat Format
        {
            // The private setter means the format cannot change after construction, so one
            // instance always describes one export format.
            get; private set;
        }

        /// <summary>
        /// GAEB-Austauschphase(-n)
        /// </summary>
        public AdeGaebExchangePhase GaebExchangePhase
        {
            // Only read for Gaeb90, Gaeb2000, GaebXml and BrineriaGaebXml. Default and any
            // unlisted value are sent as phase 81.
            get; set;
        }

        /// <summary>
        /// True, wenn Firmeninformationen enthalten sein sollen
        /// </summary>
        public bool IncludeCompanyInfo
        {
            // Sent as withcompanyinfo=true for every format when set; nothing is sent when false.
            get; set;
        }

        /// <summary>
        /// True, wenn Anlagen enthalten sein sollen
        /// </summary>
        public bool IncludeAttachments
        {
            // Sent as withattachments=true for every format when set, with no format check.
            get; set;
        }

        /// <summary>
        /// True, wenn Bilder eingebettet werden sollen, wirksam in Gaeb2000-, GAEB-XML-, ONorm-Exports und Brineria-Gaeb
        /// </summary>
        public bool EmbedPictures
        {
            // Ignored for every format other than Gaeb2000, GaebXml, BrineriaGaebXml and ONorm,
            // even when set to true.
            get; set;
        }

        /// <summary>
        /// StrukturBegrenzung (0 bis 7) für Brineria-Gaeb
        /// </summary>
        public int StructureLimitation
        {
            // Only sent for BrineriaGaebXml. Values outside 0 to 7 are clamped, so -3 is sent as
            // "0" and 12 as "7".
            get; set;
        }

        /// <summary>
        /// Datanorm Exportart Gruppen oder Artikelliste
        /// </summary>
        public bool AsArticleList
        {
            // Read only for Datanorm: true sends type=list, and false (the default) sends
            // type=group, so a Datanorm export always carries a type entry.
            get; set;
        }

        /// <summary>
        /// Umsetzung der Exportoptionen in eine Parameterliste
        /// </summary>
        /// <returns>Exportparameter in einer eindeutig zugeordneten Schlüssel-Wert-Liste</returns>
        public System.Collections.Generic.IEnumerable<System.Collections.Generic.KeyValuePair<string, string>> ToParamList()
        {
            // Entries are collected in a fixed order: format, company info, attachments, embedded
            // pictures, GAEB phase, structure limitation, Datanorm type. For example,
            // BrineriaGaebXml with IncludeCompanyInfo and EmbedPictures set, phase Default and
            // StructureLimitation 12 gives format=brineria_gaebxml, withcompanyinfo=true,
            // withembeddedpictures=true, type=81, structurelimitation=7.
            var paramList = new System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, string>>();

            //Format
            var format = Format;
            // Format is copied to a local so the default branch can replace it; all later format
            // checks read the local, not the property.
            switch (format)
            {
                // Each case adds exactly one format entry, and the GaebXml case and the default
                // case produce the same pair.
                case AdeExportFormat.GaebXml:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueGaebXml));
                        break;
                    }
                case AdeExportFormat.BrineriaGaebXml:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueBrineriaGaebXml));
                        break;
                    }
                // XmlDb is mapped to "xmldb" but appears in none of the format checks below, so it
                // gets no format-specific options.
                case AdeExportFormat.XmlDb:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueXmlDb));
                        break;
                    }
                case AdeExportFormat.ONorm:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueONorm));
                        break;
                    }
                case AdeExportFormat.Gaeb90:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueGaeb90));
                        break;
                    }
                case AdeExportFormat.Gaeb2000:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueGaeb2000));
                        break;
                    }
                case AdeExportFormat.Datanorm:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueDatanorm));
                        break;
                    }
                case AdeExportFormat.Pdf:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValuePdf));
                        break;
                    }
                case AdeExportFormat.Word:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueWord));
                        break;
                    }
                case AdeExportFormat.Word97:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueWord97));
                        break;
                    }
                case AdeExportFormat.Excel:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueExcel));
                        break;
                    }
                case AdeExportFormat.Text:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueText));
                        break;
                    }
                case AdeExportFormat.Zip:
                    {
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueZip));
                        break;
                    }
                default:
                    {
                        // Reached only by a value cast into the enum outside its members, such as
                        // (AdeExportFormat)99. Resetting the local makes every later check treat
                        // it as GaebXml, so with EmbedPictures set it yields format=gaebxml,
                        // withembeddedpictures=true and type=81.
                        format = AdeExportFormat.GaebXml;
                        paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mFormatName, mFormatValueGaebXml));
                        break;
                    }
            }
            // Firmeninfo
            if (IncludeCompanyInfo)
            {
                paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mCompanyInfoName, "true"));
            }
            // Anlagen
            if (IncludeAttachments)
            {
                paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mAttachmentsName, "true"));
            }
            // Bilder einbetten
            if (EmbedPictures)
            {
                // Tests the local format, so a value reset to GaebXml by the default branch also
                // qualifies here.
                if (format == AdeExportFormat.Gaeb2000 || format == AdeExportFormat.GaebXml || format == AdeExportFormat.BrineriaGaebXml || format == AdeExportFormat.ONorm)
                {
                    paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mEmbedPicturesName, "true"));
                }
            }
            // GAEB-Austauschphase
            if (format == AdeExportFormat.Gaeb90 || format == AdeExportFormat.Gaeb2000 || format == AdeExportFormat.GaebXml || format == AdeExportFormat.BrineriaGaebXml)
            {
                // Exactly one phase entry is added for these four formats; ONorm, Datanorm and the
                // document formats get none. X82 shares D82's value and therefore lands in the D82
                // case.
                switch (GaebExchangePhase)
                {
                    case AdeGaebExchangePhase.D80:
                        {
                            paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mExchangePhaseName, mExchangePhaseD80));
                            break;
                        }
                    case AdeGaebExchangePhase.D81:
                        {
                            paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mExchangePhaseName, mExchangePhaseD81));
                            break;
                        }
                    case AdeGaebExchangePhase.D82:
                        {
                            paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mExchangePhaseName, mExchangePhaseD82));
                            break;
                        }
                    case AdeGaebExchangePhase.D83:
                        {
                            paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mExchangePhaseName, mExchangePhaseD83));
                            break;
                        }
                    default:
                        {
                            paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mExchangePhaseName, mExchangePhaseD81));   // Gaeb-Standard
                            break;
                        }
                }
            }
            // Struktur-Begrenzung
            if (format == AdeExportFormat.BrineriaGaebXml)
            {
                var structureLimitation = StructureLimitation;
                // Clamping happens on a local copy, so the property itself keeps the out-of-range
                // value the caller set.
                if (structureLimitation < 0)
                {
                    structureLimitation = 0;
                }
                if (structureLimitation > 7)
                {
                    structureLimitation = 7;
                }
                // The default StructureLimitation of 0 is still sent, as structurelimitation=0,
                // since this entry is unconditional for BrineriaGaebXml.
                paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mStructureLimitationName, structureLimitation.ToString()));
            }
            // Datanorm-Exportart
            if (format == AdeExportFormat.Datanorm)
            {
                // Datanorm gets no phase or picture entries, so this type entry is its only option
                // besides company info and attachments.
                if (AsArticleList)
                {
                    paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mDatanormExportTypeName, mDatanormExportTypeList));
                }
                else
                {
                    paramList.Add(new System.Collections.Generic.KeyValuePair<string, string>(mDatanormExportTypeName, mDatanormExportTypeGroup));
                }
            }
            // The list is never empty, because every branch of the format switch adds an entry.
            return paramList;
        }
    }
}
