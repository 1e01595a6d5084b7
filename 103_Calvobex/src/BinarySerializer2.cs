using System;

internal partial class BinarySerializer2
{
    /// <summary>
    /// The bytes come from BitConverter in host order. Any reordering is left to WriteBytes.
    /// </summary>
    internal static void WriteInt16(short value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteInt32(int value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteSingle(float value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteDouble(double value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    /// <summary>
    /// Fills destination from its last index back to its first, so bytes come out in reverse order.
    /// For example, source bytes 01 02 03 04 become 04 03 02 01, which a little-endian host reads
    /// as the Int32 0x01020304. Offset advances by destination.Length. The buffer must hold that
    /// many bytes past offset, or an index exception leaves offset part-way advanced.
    /// </summary>
    internal static void CopyBytes(byte[] source, ref int offset, byte[] destination)
    {
        for (int index = destination.Length - 1; index >= 0; index--)
        {
            destination[index] = source[offset];
            offset = offset + 1;
        }
    }

    /// <summary>
    /// A single byte is unaffected by the reversal. Any nonzero byte reads as true.
    /// </summary>
    internal static bool ReadBoolean(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[1];
        CopyBytes(buffer, ref offset, bytes);
        return BitConverter.ToBoolean(bytes, 0);
    }

    /// <summary>
    /// Reads the byte directly, with no temporary array and no reversal, and advances offset by
    /// one.
    /// </summary>
    internal static byte ReadByte(byte[] buffer, ref int offset)
    {
        byte value = buffer[offset];
        offset = offset + 1;
        return value;
    }

    /// <summary>
    /// The read methods below each consume the width of their type: 4 bytes for Int32 and Single, 8
    /// bytes for Int64, UInt64 and Double.
    /// </summary>
    internal static int ReadInt32(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[4];
        CopyBytes(buffer, ref offset, bytes);
        return BitConverter.ToInt32(bytes, 0);
    }

    internal static long ReadInt64(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[8];
        CopyBytes(buffer, ref offset, bytes);
        return BitConverter.ToInt64(bytes, 0);
    }

    internal static ulong ReadUInt64(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[8];
        CopyBytes(buffer, ref offset, bytes);
        return BitConverter.ToUInt64(bytes, 0);
    }

    internal static float ReadSingle(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[4];
        CopyBytes(buffer, ref offset, bytes);
        return BitConverter.ToSingle(bytes, 0);
    }

    internal static double ReadDouble(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[8];
        CopyBytes(buffer, ref offset, bytes);
        return BitConverter.ToDouble(bytes, 0);
    }
}
