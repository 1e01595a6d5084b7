/*
 * Decodes a byte array into a string as UTF-8 using Encoding.UTF8.
 */
using System;
using System.Text;


namespace Calvobex.GoogleMap
{
    internal static class ByteArrayExtensionsInternal
    {
        internal static String DecodeUTF8(Byte[] bytes)
        {
            return Encoding.UTF8.GetString(bytes);
        }
    }
}
