/*
 * Builds the list of accepted action names by reflection from this class's public constants, so
 * each new const string becomes a valid Action value.
 */
using System;
using System.Linq;
using System.Reflection;

public class Actions
{
    public const string ConvertExcelToCsv = "ConvertExcelToCsv";

    public static string[] AllActions
    {
        get
        {
            // IsLiteral without IsInitOnly keeps const fields and skips static readonly ones.
            return typeof(Actions)
                .GetFields(BindingFlags.Public | BindingFlags.Static | BindingFlags.FlattenHierarchy)
                .Where(fi => fi.IsLiteral && !fi.IsInitOnly)
                .Select(c => Convert.ToString(c.GetValue(null))).ToArray();
        }
    }
}
