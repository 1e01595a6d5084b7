/*
 * Holds the fixed cell layout of the version 1 Excel format as compile-time constants. Each nested
 * class covers one worksheet and gives its row and column positions, column widths and label
 * texts, and one class holds landscape page margins. A changed index takes effect wherever the
 * constant is used, and cells placed under the old number no longer line up with it.
 */
namespace Dravitia.AVA.Converter.Excel.Version01
{
    internal static class Configuration
    {
        /// <summary>
        /// It might be useful to keep different worksheet versions (like landscape/protrait)
        /// compatible with the converter, and indicate this in the PersistentConfiguration. Settings
        /// that have been introduces in this already take partial use of this possibility, but
        /// aren't fully consistent at the moment. They effectively represent the original version.
        /// </summary>
        internal const int EXCEL_WRITER_VERSION = 1;

        /// <summary>
        /// The next plain integer after EXCEL_WRITER_VERSION; neither constant is tied to the
        /// ExcelWriterVersion enum.
        /// </summary>
        internal const int EXCEL_WRITER_VERSION_V2 = 2;

        /// <summary>
        /// Header in row 1 and four core columns 1 to 4, then the unit tag in column 5 and the item
        /// numbers for the dropdown in column 6.
        /// </summary>
        internal static class CalculationSheet
        {
            public const int ROW_INDEX_HEADER = 1;

            public const int COLUMN_INDEX_REFERENCE = 1;
            public const int COLUMN_INDEX_COMMENT = 2;
            public const int COLUMN_INDEX_PRICE_COMPONENT = 3;
            public const int COLUMN_INDEX_RESULT = 4;

            /// <summary>
            /// Only column 5 of these two gets a width constant below; column 6 has none.
            /// </summary>
            public const int COLUMN_INDEX_UNIT_TAG = 5;
            public const int COLUMN_INDEX_POSITION_ITEM_NUMBERS_FOR_DROPDOWN = 6;

            public const double COLUMN_WIDTH_REFERENCE = 15;
            public const double COLUMN_WIDTH_COMMENT = 76;
            public const double COLUMN_WIDTH_PRICE_COMPONENT = 20;
            public const double COLUMN_WIDTH_RESULT = 15;

            public const double COLUMN_WIDTH_UNIT_TAG = 12;
        }
        /// <summary>
        /// Rows 2 to 10 hold fixed entries below the version row 1 of PersistentConfiguration, and
        /// serialized data starts at row 11, so a new fixed row has to stay above
        /// ROW_INDEX_FIRST_LINE_OF_SERIALIZATION or push it down.
        /// </summary>
        internal static class ConfigSheet
        {
            public const int ROW_INDEX_SERV_SPEC_INDEX = 2;

            public const int COLUMN_INDEX_SERV_SPEC_INDEX_LABEL = 1;
            public const int COLUMN_INDEX_SERV_SPEC_INDEX_VALUE = 2;

            public const int ROW_INDEX_BRANDING_COMMENT = 3;
            public const int COLUMN_INDEX_BRANDING_COMMENT = 1;

            /// <summary>
            /// Rows 4 to 6 name the overview, project info and calculation worksheets, each with
            /// its label in column 1 and the name in column 2.
            /// </summary>
            public const int ROW_INDEX_WORKSHEET_REFERENCE_OVERVIEW = 4;
            public const int ROW_INDEX_WORKSHEET_REFERENCE_PROJECT_INFO = 5;
            public const int ROW_INDEX_WORKSHEET_REFERENCE_CALCULATION = 6;

            public const int COLUMN_INDEX_WORKSHEET_REFERENCE_OVERVIEW_LABEL = 1;
            public const int COLUMN_INDEX_WORKSHEET_REFERENCE_PROJECT_INFO_LABEL = 1;
            public const int COLUMN_INDEX_WORKSHEET_REFERENCE_CALCULATION_LABEL = 1;

            public const int COLUMN_INDEX_WORKSHEET_REFERENCE_OVERVIEW_VALUE = 2;
            public const int COLUMN_INDEX_WORKSHEET_REFERENCE_PROJECT_INFO_VALUE = 2;
            public const int COLUMN_INDEX_WORKSHEET_REFERENCE_CALCULATION_VALUE = 2;

            public const string LABEL_WORKSHEET_REFERENCE_OVERVIEW = "Worksheetname Overview";
            public const string LABEL_WORKSHEET_REFERENCE_PROJECT_INFO = "Worksheetname ProjectInfo";
            public const string LABEL_WORKSHEET_REFERENCE_CALCULATION = "Worksheetname Calculation";

            /// <summary>
            /// Row 7 takes the German notice and row 8 the English one; each text constant sits
            /// beside the other language's row, so pair them by name.
            /// </summary>
            public const int ROW_INDEX_LABEL_GERMAN = 7;
            public const int COLUMN_INDEX_LABEL_GERMAN = 1;
            public const string LABEL_ENGLISH = "This worksheet contains configuration data needed so the file can be read again as GAEB file. Please do not modify any values.";

            public const int ROW_INDEX_LABEL_ENGLISH = 8;
            public const int COLUMN_INDEX_LABEL_ENGLISH = 1;
            public const string LABEL_GERMAN = "Dieses Arbeitsblatt enthält Konfigurationsdaten, die dem späteren Einlesen als GAEB Datei dienen. Bitte ändern Sie keine Werte.";
            public const string LABEL_VERSION = "Configuration Version";

            /// <summary>
            /// Row 9 keeps the timestamp in column 1 and its readable form in column 2.
            /// </summary>
            public const int ROW_INDEX_TIMESTAMP = 9;
            public const int COLUMN_INDEX_TIMESTAMP = 1;
            public const int COLUMN_INDEX_READABLE_TIMESTAMP = 2;

            public const int ROW_INDEX_TRACKING_IDENTIFIER = 10;
            public const int COLUMN_INDEX_TRACKING_IDENTIFIER = 1;
            /// <summary>
            /// Serialization fills column 1 from row 11 downward, and that column also carries the
            /// labels above; it gets the width of 120.
            /// </summary>
            public const int ROW_INDEX_FIRST_LINE_OF_SERIALIZATION = 11;
            public const string LABEL_SERV_SPEC_INDEX = "Service Specification Index";
            public const int COLUMN_INDEX_SERIALIZATION = 1;
            public const double COLUMN_WIDTH_FIRST_COLUMN = 120;
        }

        internal static class General
        {
            public const double LANDSCAPE_BORDER_LEFT_AND_RIGHT = 0.4;
            public const double LANDSCAPE_BORDER_BOTTOM = 1;
        }

        /// <summary>
        /// Project name in row 1, project VAT in row 2 and column headers in row 3; the item
        /// columns run from 1 to 13.
        /// </summary>
        internal static class OverviewSheet
        {
            /// <summary>
            /// The quantity, unit price and deductions can be events
            /// with recurring decimals. This is a problem for the total price, which
            /// would have an unlimited number of decimal numbers if written back
            /// as number. To avoid this, the total price (derived through excel formula)
            /// will be shortened to two decimal places. The original value will not be lost
            /// as it is stored in a detail element.
            /// This behaviour is only used for the total price cells
            /// </summary>
            public const string CHARACTER_OVERFLOW_STOPPER = "\"\"";
            /// <summary>
            /// The GUID comes last at 13, after parent at 12, and neither of the two has a width
            /// constant below.
            /// </summary>
            public const int COLUMN_INDEX_GUID = 13;
            public const int COLUMN_INDEX_TYPE = 1;
            public const int COLUMN_INDEX_REFERENCE = 2;
            public const int COLUMN_INDEX_SHORTTEXT = 3;
            public const int COLUMN_INDEX_LONGTEXT = 4;

            // This is the "Menge" column in German
            public const int COLUMN_INDEX_QUANTITY = 5;

            public const int COLUMN_INDEX_UNIT_TAG = 6;
            public const int COLUMN_INDEX_UNIT_PRICE = 7;
            public const int COLUMN_INDEX_TOTAL_PRICE = 8;
            public const int COLUMN_INDEX_DEDUCTION = 9;
            public const int COLUMN_INDEX_TOTAL_PRICE_DEDUCTED = 10;
            public const int COLUMN_INDEX_VAT = 11;
            public const int COLUMN_INDEX_PARENT = 12;
            public const int ROW_INDEX_PROJECT_NAME = 1;
            public const int ROW_INDEX_PROJECT_VAT = 2;

            public const int ROW_INDEX_HEADER = 3;
            public const double COLUMN_WIDTH_TYPE = 15;
            public const double COLUMN_WIDTH_REFERENCE = 15;
            public const double COLUMN_WIDTH_SHORTTEXT = 30;
            public const double COLUMN_WIDTH_LONGTEXT = 10;
            public const double COLUMN_WIDTH_QUANTITY = 9;
            public const double COLUMN_WIDTH_UNIT_TAG = 8;
            public const double COLUMN_WIDTH_UNIT_PRICE = 9;
            public const double COLUMN_WIDTH_DEDUCTION = 9;
            public const double COLUMN_WIDTH_TOTAL_PRICE = 12;
            public const double COLUMN_WIDTH_TOTAL_PRICE_DEDUCTED = 14;
            public const double COLUMN_WIDTH_VAT = 7;
            /// <summary>
            /// The project name value spans 10 columns; the name and VAT labels share column 1 and
            /// their values share column 2.
            /// </summary>
            public const int COLUMN_SPAN_PROJECT_NAME = 10;
            public const int COLUMN_INDEX_PROJECT_NAME_LABEL = 1;
            public const int COLUMN_INDEX_PROJECT_NAME_VALUE = 2;
            public const int COLUMN_INDEX_PROJECT_VAT_LABEL = 1;
            public const int COLUMN_INDEX_PROJECT_VAT_VALUE = 2;
        }

        /// <summary>
        /// Labels go in column 1 and values in column 2, with the project name in row 1 and the
        /// price component header in row 2.
        /// </summary>
        internal static class ProjectInfoSheet
        {
            public const int COLUMN_INDEX_LABELS = 1;
            public const int COLUMN_INDEX_VALUES = 2;

            public const int ROW_INDEX_PROJECT_NAME = 1;
            public const int ROW_INDEX_PRICE_COMPONENTS_HEADER = 2;
            /// <summary>
            /// Unlike the widths of the other sheets, these two are int rather than double.
            /// </summary>
            public const int COLUMN_WIDTH_LABELS = 30;
            public const int COLUMN_WIDTH_VALUES = 40;

            /// <summary>
            /// Spacing in rows: 4 empty rows for the bidder name, a 2-row gap between buyer and
            /// bidder, and a 1-row gap between price components and buyer.
            /// </summary>
            public const int ROW_COUNT_FREE_LINES_FOR_BIDDER_NAME = 4;
            public const int ROW_COUNT_GAP_BETWEEN_BUYER_AND_BIDDER = 2;
            public const int ROW_COUNT_GAP_BETWEEN_PRICE_COMPONENTS_AND_BUYER = 1;
        }
    }
}
