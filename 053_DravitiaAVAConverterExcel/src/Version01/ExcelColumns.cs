namespace Dravitia.AVA.Converter.Excel.Version01
{
    /// <summary>
    /// Column numbers of the overview sheet, as the overview reader reads them (1-based).
    /// </summary>
    internal enum ExcelColumns
    {
        Type = 1,
        Reference = 2,
        ShortText = 3,
        LongText = 4,
        Quantity = 5,
        UnitTag = 6,
        UnitPrice = 7,
        TotalPrice = 8,
        Deduction = 9,
        TotalPriceDeducted = 10,
        Vat = 11,
        Parent = 12,
        Id = 13
    }
}
