/*
 * Converts raw data-reader field values to .NET types, mapping null and DBNull to 0, false, "" or
 * null. The non-null branch unboxes with a direct cast, so the boxed type must match exactly. For
 * example, a smallint column arrives as Int16, and CInt would throw InvalidCastException.
 */
using System;

namespace Calvario.Configuration.Helpers
{
    internal static class DbConvert
    {
        public static bool CBool(object dbField) =>
            !(dbField is null) && (dbField != DBNull.Value && (bool)dbField);

        public static byte CByte(object dbField) =>
            (dbField == null || dbField == DBNull.Value) ? (byte)0 : (byte)dbField;

        public static DateTime? CDate(object dbField) =>
            (dbField == null || dbField == DBNull.Value) ? null : (DateTime?)dbField;

        public static double CDbl(object dbField) =>
            (dbField == null || dbField == DBNull.Value) ? 0d : (double)dbField;

        public static int CInt(object dbField) =>
            (dbField == null || dbField == DBNull.Value) ? 0 : (int)dbField;

        public static long CLng(object dbField) =>
            (dbField == null || dbField == DBNull.Value) ? 0L : (long)dbField;

        public static string CStr(object dbField) =>
            (dbField != null && dbField != DBNull.Value) ? (string)dbField : "";

    }
}
