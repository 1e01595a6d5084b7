/*
 * Holds fixed product constants and a Profile record that the static constructor fills once, from
 * ValueProvider and StringLookup results, before Profile is first read; the constants are inlined
 * and do not trigger it.
 */
using System;

internal class ProductInfo
{
    internal static readonly SerializableRecord Profile;
    internal const string DisplayLabel = "Sample Software Company";
    internal const int Limit = 30;
    internal const string IdentifierOne = "F0283FB3-D155-450B-99F0-16A07D13541C";
    internal const string IdentifierTwo = "4871A96F-5D5B-485A-BEEB-9CD1D271EF73";

    static ProductInfo()
    {
        SerializableRecord record = new SerializableRecord();
        record.ByteValue = (byte)ValueProvider.GetValue(1);
        record.ShortValue = (short)ValueProvider.GetValue(23);
        record.Label = StringLookup.GetString("", 62811);
        record.Description = StringLookup.GetString("", 59134);
        // DateTime's constructor throws if any component is out of range, and thrown here it
        // surfaces as TypeInitializationException, leaving the class unusable.
        record.Timestamp = new DateTime(
            ValueProvider.GetValue(24),
            ValueProvider.GetValue(23),
            ValueProvider.GetValue(25),
            ValueProvider.GetValue(10),
            ValueProvider.GetValue(26),
            ValueProvider.GetValue(10),
            ValueProvider.GetValue(1),
            (DateTimeKind)ValueProvider.GetValue(0));
        Profile = record;
    }
}
