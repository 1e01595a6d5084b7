/*
 * Holds the parsed command-line values as process-wide static state: Program.GetAppSettings writes
 * all four properties first, then Main and Program.ConvertExcelToCsv read them. The setters store
 * whatever they receive without checking or persisting it.
 */
using System;
using System.Windows;

public class AppSettings
{
    private static string _Action;
    /// <summary>
    /// Main checks this case-insensitively against Actions.AllActions.
    /// </summary>
    public static string Action
    {
        get
        {
            return _Action;
        }
        set
        {
            _Action = value;
        }
    }

    private static string _CsvFileName;
    public static string CsvFileName
    {
        get
        {
            return _CsvFileName;
        }
        set
        {
            _CsvFileName = value;
        }
    }

    private static string _ExcelFilePath;
    public static string ExcelFilePath
    {
        get
        {
            return _ExcelFilePath;
        }
        set
        {
            _ExcelFilePath = value;
        }
    }

    private static string _OutputDirectory;
    public static string OutputDirectory
    {
        get
        {
            return _OutputDirectory;
        }
        set
        {
            _OutputDirectory = value;
        }
    }
}
