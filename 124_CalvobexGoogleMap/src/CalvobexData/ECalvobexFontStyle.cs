namespace Calvobex.GoogleMap.CalvobexData
{
    /// <summary>
    /// Specifies style information applied to text. 
    /// </summary>
    public enum ECalvobexFontStyle
    {
        /// <summary>
        /// Normal text.
        /// </summary>
        Regular = 0,

        /// <summary>
        /// Bold text. 
        /// </summary>
        Bold = 1,

        /// <summary>
        /// Italic text. 
        /// </summary>
        Italic = 2,

        /// <summary>
        /// Underlined text. 
        /// </summary>
        Underline = 4,

        /// <summary>
        /// Text with a line through it. 
        /// </summary>
        Strikeout = 8
    }
}
