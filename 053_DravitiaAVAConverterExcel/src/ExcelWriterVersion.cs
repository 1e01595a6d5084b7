namespace Dravitia.AVA.Converter.Excel
{
    /// <summary>
    /// Defines how to write an excel file. The actual converter
    /// will know how to map the format version to the respective writer and
    /// reader classes.
    /// </summary>
    public enum ExcelWriterVersion
    {
        /// <summary>
        /// The only format version so far; the converter picks reader and writer classes from it.
        /// </summary>
        Version01
    }
}
