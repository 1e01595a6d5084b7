/*
 * Reads and writes the non-public instance field _lastAddress of the X31 converter through
 * reflection, in the same way as the DA11 extensions. If the field cannot be found, GetField
 * returns null and the next call throws.
 */
using Dravitia.REB.Formulas;
using System.Reflection;

namespace Calvario.GAEB.Extensions
{
    internal static class RebX31ConverterExtensions
    {
        public static RowAddress GetLastRowAddress(this Dravitia.REB.X31.GaebXmlV32X31Converter da11Converter)
        {
            var fieldInfo = da11Converter
                .GetType()
                .GetField("_lastAddress", BindingFlags.Instance | BindingFlags.NonPublic);
            return fieldInfo.GetValue(da11Converter) as RowAddress;
        }

        public static void SetLastRowAddress(this Dravitia.REB.X31.GaebXmlV32X31Converter x31Converter, RowAddress lastRowAddress)
        {
            var fieldInfo = x31Converter
                .GetType()
                .GetField("_lastAddress", BindingFlags.Instance | BindingFlags.NonPublic);
            // This has to run before ConvertToX31 for the address to affect the output.
            fieldInfo.SetValue(x31Converter, lastRowAddress);
        }
    }
}
