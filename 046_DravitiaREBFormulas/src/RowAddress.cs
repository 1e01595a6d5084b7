namespace Dravitia.REB.Formulas
{
    /// <summary>
    /// The address of a REB row: page (4 digits), row letter and index, written "PPPPRI"
    /// (e.g. "0001A0"); other rows reference a row by this address.
    /// </summary>
    public class RowAddress
    {
        public string PageNumber { get; set; }

        public string RowNumber { get; set; }

        public string Index { get; set; }

        /// <summary>
        /// The page is padded with zeros to four digits and a blank index counts as 0, the form
        /// that <see cref="REBNumericalOrAddress.ParseREBAddress"/> gives references.
        /// </summary>
        public override string ToString()
        {
            return (PageNumber ?? string.Empty).Trim().PadLeft(4, '0') + (RowNumber ?? " ") + (string.IsNullOrWhiteSpace(Index) ? "0" : Index);
        }
    }
}
