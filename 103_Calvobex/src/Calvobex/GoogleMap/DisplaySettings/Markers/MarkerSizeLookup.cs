/*
 * Maps each MarkerSizeOption to a row of SizeTable, using the option's integer value as the row
 * index. Each row holds three columns: border width, a secondary value and draw order. Callers
 * pass the size option and receive the value from the matching column.
 */
namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    internal static class MarkerSizeLookup
    {
        #region Private Constants
        private const int BorderWidthColumn = 0;
        private const int SecondaryColumn = 1;
        private const int DrawOrderColumn = 2;
        #endregion



        #region Static Fields
        private static readonly double[,] SizeTable;
        #endregion



        #region Private Static Methods
        /// <summary>
        /// The cast requires option values to lie within the table's row range; any other value
        /// throws IndexOutOfRangeException.
        /// </summary>
        private static int GetRowIndex(MarkerSizeOption option)
        {
            return (int)option;
        }
        #endregion



        #region Internal Static Methods
        internal static double GetBorderWidth(MarkerSizeOption option)
        {
            return SizeTable[GetRowIndex(option), BorderWidthColumn];
        }

        internal static double GetSecondaryValue(MarkerSizeOption option)
        {
            return SizeTable[GetRowIndex(option), SecondaryColumn];
        }

        internal static int GetDrawOrder(MarkerSizeOption option)
        {
            // Draw order is stored as a double and truncated toward zero, so 2.9 becomes 2.
            return (int)SizeTable[GetRowIndex(option), DrawOrderColumn];
        }
        #endregion
    }
}
