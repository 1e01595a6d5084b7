/*
 * Packs primitive values into a caller-supplied byte array and reads them back. Each method takes
 * the position by ref and advances it by the bytes it uses, so calls can be chained over one
 * buffer. Writers turn values into bytes in host byte order with BitConverter and copy them
 * through WriteBytes. Readers copy a fixed-size slice into a temporary array through ReadBytes and
 * convert it back. Values must be read in the same order and widths they were written.
 */
using System;
using System.Text;

internal partial class BinarySerializer
{
    internal static void WriteBytes(byte[] source, byte[] buffer, ref int offset)
    {
        // There is no bounds check: if the buffer runs out, an IndexOutOfRangeException is thrown
        // after the earlier bytes are written and offset has moved past them.
        for (int i = 0; i < source.Length; i++)
        {
            buffer[offset] = source[i];
            offset = offset + 1;
        }
    }

    internal static void WriteBool(bool value, byte[] buffer, ref int offset)
    {
        // A bool takes one byte.
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteByte(byte value, byte[] buffer, ref int offset)
    {
        buffer[offset] = value;
        offset = offset + 1;
    }

    internal static void WriteInt16(short value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteUInt16(ushort value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteInt64(long value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteUInt64(ulong value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteSingle(float value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteSingleBits(float value, byte[] buffer, ref int offset)
    {
        // Keep start because offset moves past the four bytes during the write.
        int start = offset;
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);

        // Reverse the four bytes; on a little-endian host this puts the float in big-endian order,
        // with the sign and exponent first.
        byte swap = buffer[start];
        buffer[start] = buffer[start + 3];
        buffer[start + 3] = swap;
        swap = buffer[start + 1];
        buffer[start + 1] = buffer[start + 2];
        buffer[start + 2] = swap;

        // Move the sign bit from the first byte to the top of the second, and shift the whole
        // 8-bit exponent into the first byte. Example: 1.0f is 3F 80 00 00 after the swap and ends
        // as 7F 00 00 00, which is exponent 127 followed by the mantissa.
        byte sign = (byte)(buffer[start] & 0x80);
        byte exponentBit = (byte)(buffer[start + 1] & 0x80);
        buffer[start] = (byte)(buffer[start] << 1 | exponentBit >> 7);
        buffer[start + 1] = (byte)(buffer[start + 1] & 0x7F | sign);
    }

    internal static void WriteDouble(double value, byte[] buffer, ref int offset)
    {
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static void WriteDateTime(DateTime value, byte[] buffer, ref int offset)
    {
        // Only Ticks is stored, so DateTimeKind is lost and ReadDateTime returns a value of kind
        // Unspecified.
        WriteInt64(value.Ticks, buffer, ref offset);
    }

    internal static void WriteString(string value, byte[] buffer, ref int offset)
    {
        // The prefix is the UTF-8 byte count written as eight bytes, not the character count. "é"
        // writes length 2 and then two bytes, 10 bytes in all. A null value throws.
        byte[] bytes = Encoding.UTF8.GetBytes(value);
        WriteInt64(bytes.Length, buffer, ref offset);
        WriteBytes(bytes, buffer, ref offset);
    }

    internal static void WriteInt32(int value, byte[] buffer, ref int offset)
    {
        // This writes the four bytes of value and advances offset by 4.
        WriteBytes(BitConverter.GetBytes(value), buffer, ref offset);
    }

    internal static short ReadInt16(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[2];
        ReadBytes(buffer, ref offset, bytes);
        return BitConverter.ToInt16(bytes, 0);
    }

    internal static ushort ReadUInt16(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[2];
        ReadBytes(buffer, ref offset, bytes);
        return BitConverter.ToUInt16(bytes, 0);
    }

    internal static uint ReadUInt32(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[4];
        ReadBytes(buffer, ref offset, bytes);
        return BitConverter.ToUInt32(bytes, 0);
    }

    internal static ulong ReadUInt64(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[8];
        ReadBytes(buffer, ref offset, bytes);
        return BitConverter.ToUInt64(bytes, 0);
    }

    internal static float ReadSingle(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[4];
        ReadBytes(buffer, ref offset, bytes);
        return BitConverter.ToSingle(bytes, 0);
    }

    internal static double ReadDouble(byte[] buffer, ref int offset)
    {
        byte[] bytes = new byte[8];
        ReadBytes(buffer, ref offset, bytes);
        return BitConverter.ToDouble(bytes, 0);
    }

    internal static DateTime ReadDateTime(byte[] buffer, ref int offset)
    {
        return new DateTime(ReadInt64(buffer, ref offset));
    }
}
