/*
 * Helpers over ClosedXML that address cells by row and column number, build A1-style cell and
 * range references, and read or write typed cell values and styles. The reference builders stack
 * on each other: ToExcelColumnName turns a number into column letters, ToExcelCellReference adds
 * the row and optional dollar signs, and the range and sheet-qualified overloads join those
 * results. Every typed read goes through the private GetCellValue, which swallows conversion
 * errors and returns the type's default, so callers get 0 or null instead of an exception.
 */
using ClosedXML.Excel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Dravitia.AVA.Converter.Excel
{
    internal static class ExcelExtensions
    {
        /// <summary>
        /// Returns a list of the worksheet names in the given workbook
        /// </summary>
        public static List<string> GetWorksheetNames(this IXLWorkbook workbook)
        {
            // Names come back in the order of the workbook's Worksheets collection.
            return workbook.Worksheets.Select(ws => ws.Name).ToList();
        }

        /// <summary>
        /// Transforms an int like 27 to "AA".
        /// See https://stackoverflow.com/a/1212458
        /// </summary>
        public static string ToExcelColumnName(this int columnNumber)
        {
            // Works as base 26 with no zero digit: subtracting 1 before the modulo maps 1..26 to
            // A..Z. For 27, modulo is 0 giving 'A' and dividend becomes 1, then another 'A', so
            // the result is "AA"; for 52 the steps give 'Z' then 'A', so "AZ". A zero or negative
            // number returns an empty string.
            var dividend = columnNumber;
            var columnName = String.Empty;
            while (dividend > 0)
            {
                var modulo = (dividend - 1) % 26;
                columnName = Convert.ToChar(65 + modulo) + columnName;
                dividend = ((dividend - modulo) / 26);
            }

            return columnName;
        }

        public static string ToExcelCellReference(int row, int column, bool isAbsolute = false)
        {
            if (isAbsolute)
            {
                // An absolute reference pins both parts, so row 3 and column 28 give "$AB$3".
                return "$" + ToExcelColumnName(column) + "$" + row;
            }
            else
            {
                return ToExcelColumnName(column) + row;
            }
        }

        public static string ToExcelCellReference(string worksheetName, int row, int column, bool isAbsolute = false)
        {
            // The sheet name is always wrapped in single quotes, so names with spaces also work,
            // as in 'Sheet 1'!B2.
            return "'" + worksheetName + "'!" + ToExcelCellReference(row, column, isAbsolute);
        }

        public static string ToExcelCellRange(int fromRow, int fromColumn, int toRow, int toColumn, bool isAbsolute)
        {
            // Both corners share the same isAbsolute flag, so a range is either fully absolute or
            // fully relative.
            return ToExcelCellReference(fromRow, fromColumn, isAbsolute) + ":" + ToExcelCellReference(toRow, toColumn, isAbsolute);
        }

        public static string ToExcelCellRange(string worksheetName, int fromRow, int fromColumn, int toRow, int toColumn, bool isAbsolute)
        {
            return "'" + worksheetName + "'!" + ToExcelCellRange(fromRow, fromColumn, toRow, toColumn, isAbsolute);
        }

        public static void SetCellFormula(this IXLWorksheet worksheet, int row, int column, string value)
        {
            // The value is set as an A1-style formula, which is the notation the reference helpers
            // above produce.
            worksheet.Cell(row, column).FormulaA1 = value;
        }

        public static void SetCellValue<T>(this IXLWorksheet worksheet, int row, int column, T value)
        {
            if (value is string stringValue)
            {
                // Strings longer than 32,767 chars in a cell result in an error
                worksheet.Cell(row, column).SetValue<string>(stringValue.WithMaxLength(32767));
                // Word wrapping is disabled for all cells with string values
                var cell = worksheet.Cell(row, column);
                if (cell.Style.Alignment.WrapText)
                {
                    cell.Style.Alignment.WrapText = false;
                }
            }
            else
            {
                // Non-string values are handed to ClosedXML's generic SetValue unchanged.
                worksheet.Cell(row, column).SetValue(value);
            }
        }

        public static bool HasCellValue(this IXLWorksheet worksheet, int row, int column, bool includeCellFormula)
        {
            // A cell with only a formula can count as empty here, so the formula check is needed
            // when includeCellFormula is set; a non-empty cell returns true either way.
            var isEmpty = worksheet.Cell(row, column).IsEmpty();
            if (isEmpty && includeCellFormula)
            {
                return worksheet.Cell(row, column).HasFormula;
            }

            return !isEmpty;
        }

        public static bool HasCellValue(this IXLWorksheet worksheet, int row, int column)
        {
            return worksheet.HasCellValue(row, column, false);
        }

        public static void SetCellBoldStyle(this IXLWorksheet worksheet, int row, int column)
        {
            worksheet.Cell(row, column).Style.Font.Bold = true;
        }

        public static void SetCellBoldWithBottomThinBorder(this IXLWorksheet worksheet, int row, int column)
        {
            worksheet.SetCellBoldStyle(row, column);
            worksheet.Cell(row, column).Style.Border.BottomBorder = XLBorderStyleValues.Thin;
        }

        public static void SetCellBottomThinBorder(this IXLWorksheet worksheet, int row, int column)
        {
            worksheet.Cell(row, column).Style.Border.BottomBorder = XLBorderStyleValues.Thin;
        }

        public static string GetCellFormula(this IXLWorksheet worksheet, int row, int column)
        {
            var cell = worksheet.Cell(row, column);
            return worksheet.Cell(row, column).FormulaA1;
        }

        public static string GetCellValueAsString(this IXLWorksheet worksheet, int row, int column)
        {
            var cellValue = worksheet.GetCellValue<string>(row, column);
            if (cellValue == null)
            {
                return cellValue;
            }

            // CRLF, a lone CR and a lone LF all become Environment.NewLine, and any leading U+FEFF
            // byte-order marks are trimmed. A null value from a failed read is returned as it is.
            return Regex.Replace(cellValue, @"\r\n?|\n", Environment.NewLine).TrimStart('\ufeff');
        }

        public static string GetCellValueAsString(this IXLWorksheet worksheet, string address)
        {
            var cellValue = worksheet.GetCellValue<string>(address);
            if (cellValue == null)
            {
                return cellValue;
            }

            return Regex.Replace(cellValue, @"\r\n?|\n", Environment.NewLine).TrimStart('\ufeff');
        }

        public static decimal GetCellValueAsDecimal(this IXLWorksheet worksheet, int row, int column, bool evaluateFormula = true, bool abortIfErrorOrMissing = false)
        {
            // An empty cell reads as 0 at once, without evaluating anything.
            if (abortIfErrorOrMissing && worksheet.Cell(row, column).IsEmpty())
            {
                return 0m;
            }


            // With evaluation, a value that cannot be read becomes 0 through GetCellValue's
            // default.
            if (evaluateFormula)
            {
                return worksheet.GetCellValue<decimal>(row, column);
            }
            else
            {
                try
                {
                    // CachedValue is the stored result of the cell and is read without
                    // recalculating the formula; a null value converts to 0 and a failed
                    // conversion also returns 0.
                    return Convert.ToDecimal(worksheet.Cell(row, column).CachedValue);
                }
                catch
                {
                    return 0m;
                }
            }
        }

        public static int GetCellValueAsInt32(this IXLWorksheet worksheet, int row, int column)
        {
            // A cell that cannot be read as an integer gives 0, so the version number read from
            // the Config sheet falls into the unsupported branch of the reader.
            return worksheet.GetCellValue<int>(row, column);
        }

        public static void SetColumnNumberFormat(this IXLWorksheet worksheet, int column, string format)
        {
            // The format is set on the style of the whole column, so it covers every cell in that
            // column.
            worksheet.Column(column).Style.NumberFormat.Format = format;
        }

        /// <summary>
        /// The data validation of the range (named SetDataValidation in this ClosedXML version).
        /// </summary>
        public static IXLDataValidation CreateDataValidation(this IXLRange range) => range.SetDataValidation();

        /// <summary>
        /// The comment of the cell, created when missing (the Comment property in this ClosedXML version).
        /// </summary>
        public static IXLComment CreateComment(this IXLCell cell) => cell.Comment;

        /// <summary>
        /// Any exception from GetValue is swallowed, and default(T) is returned instead: 0 for
        /// numeric types and null for strings.
        /// </summary>
        private static T GetCellValue<T>(this IXLWorksheet worksheet, int row, int column)
        {
            try
            {
                return worksheet.Cell(row, column).GetValue<T>();
            }
            catch { }
            return default(T);
        }

        private static T GetCellValue<T>(this IXLWorksheet worksheet, string address)
        {
            try
            {
                return worksheet.Cell(address).GetValue<T>();
            }
            catch { }
            return default(T);
        }
    }
}
