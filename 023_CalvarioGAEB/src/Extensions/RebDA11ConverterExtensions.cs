/*
 * Reads and writes the non-public instance field _lastAddress of the DA11 converter through
 * reflection. The writer uses the setter to seed the row address the generated rows continue
 * after. If GetField finds no such field it returns null, and the following GetValue or SetValue
 * call then throws.
 */
using Dravitia.REB.Formulas;
using System;
using System.Reflection;

namespace Calvario.GAEB.Extensions
{
    internal static class RebDA11ConverterExtensions
    {
        public static RowAddress GetLastRowAddress(this Dravitia.REB.FromAVA.Converter da11Converter)
        {
            var fieldInfo = da11Converter
                .GetType()
                .GetField("_lastAddress", BindingFlags.Instance | BindingFlags.NonPublic);
            // The as-cast yields null when the field holds a value that is not a RowAddress.
            return fieldInfo.GetValue(da11Converter) as RowAddress;
        }

        public static void SetLastRowAddress(this Dravitia.REB.FromAVA.Converter da11Converter, RowAddress lastRowAddress)
        {
            var fieldInfo = da11Converter
                .GetType()
                .GetField("_lastAddress", BindingFlags.Instance | BindingFlags.NonPublic);
            fieldInfo.SetValue(da11Converter, lastRowAddress);
        }
    }
}
