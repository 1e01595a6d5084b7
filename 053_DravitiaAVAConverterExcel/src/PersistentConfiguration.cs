/*
 * Names the configuration worksheet and puts its version label and value in row 1, columns 1 and
 * 2.
 */
namespace Dravitia.AVA.Converter.Excel
{
    internal static class PersistentConfiguration
    {
        public const string CONFIGURATION_WORKSHEET_NAME = "Config";
        public const int ROW_INDEX_VERSION = 1;
        public const int COLUMN_INDEX_VERSION_LABEL = 1;
        public const int COLUMN_INDEX_VERSION_VALUE = 2;
    }
}
