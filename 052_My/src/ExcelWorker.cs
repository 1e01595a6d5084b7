/*
 * Reads an Excel workbook with Syncfusion XlsIO and writes it to a CSV file using semicolons as
 * separators.
 */
using Syncfusion.XlsIO;
using System.IO;

public class ExcelWorker
{
    public static void ConvertExcelToCsv(string inputExcelFilePath, string outputCsvFilePath)
    {
        using (ExcelEngine excelEngine = new ExcelEngine())
        {
            IWorkbook workbook;
            using (var fileStream = new FileStream(inputExcelFilePath, FileMode.Open, FileAccess.Read))
            {
                workbook = excelEngine.Excel.Workbooks.Open(fileStream);
            }

            // FileMode.Create overwrites a CSV file that already exists at this path.
            using (var fileStream = new FileStream(outputCsvFilePath, FileMode.Create, FileAccess.Write))
            {
                // The second argument is the field separator, so the output is
                // semicolon-delimited.
                workbook.SaveAs(fileStream, ";");
            }

            workbook.Close();
        }
    }
}
