/*
 * Turns encoded text into record objects. Each read method returns null for null or empty input,
 * then passes the text through Base64Codec.hoa, PassProcessor.ProcessSecondPass and the cipher
 * held in hhq before building a record; any exception on the way also yields null. ReadDocument
 * and ReadPayload first cut the content out of a data tag and apply ArrayUtil.hcm, and differ only
 * in the record type they fill. ReadPartByName skips both extra steps and hands its bytes to the
 * inherited ReadRecord.
 */
using System;

internal class ResponseParser :
    PayloadReader
{
    internal ResponseParser()
    {
        // Every read method depends on hhq being set here before it runs.
        hhq = new DefaultTripleDesCipher();
    }

    private static string GetNextContent(string input)
    {
        // This assumes the input starts with the opening tag and ends with the closing tag.
        int startTag = input.IndexOf("<data>") + "<data>".Length;
        // The length removes both tags from the total, so "<data>AB</data>" (15 characters) gives
        // start 6, length 15 - 6 - 7 = 2, and the result "AB".
        string endTag = input.Substring(startTag, input.Length - "<data>".Length - "</data>".Length);

        return endTag;
    }

    protected internal override SerializableRecord2 CreateHandler(byte type)
    {
        SerializableRecord2 result = null;
        try
        {
            // Only the bytes 1, 2 and 3 create a record; any other value leaves result null.
            switch (type)
            {
                case 1:
                    {
                        result = new DefaultStore();
                        break;
                    }
                case 2:
                    {
                        result = new SettingsEntry();
                        break;
                    }
                case 3:
                    {
                        result = new SettingsRecord();
                        break;
                    }
            }
        }
        catch
        {
            // A constructor that throws is reported the same way as an unknown type byte.
            result = null;
        }
        return result;
    }

    internal override SerializableRecord2 ReadPartByName(string data)
    {
        bool argument = string.IsNullOrEmpty(data);
        if (argument)
        {
            return null;
        }

        SerializableRecord2 record = null;

        try
        {
            byte[] encrypted = Base64Codec.hoa(data);
            // The return value, if any, is not kept; the cipher then reads the same encrypted
            // array.
            PassProcessor.ProcessSecondPass(encrypted);
            byte[] decrypted = hhq.hnh(encrypted);

            record = ReadRecord(decrypted);
        }
        catch
        {
            //Return null
            record = null;
        }
        return record;
    }

    internal TimedRecord ReadDocument(string data)
    {
        bool argument = string.IsNullOrEmpty(data);
        if (argument)
        {
            return null;
        }

        TimedRecord record = null;

        try
        {
            string stateData = GetNextContent(data);
            byte[] encrypted = Base64Codec.hoa(stateData);
            // This step runs from index 0 to the second-to-last index before the second pass;
            // ReadPartByName does not apply it.
            ArrayUtil.hcm(encrypted, 0, encrypted.Length - 1);
            PassProcessor.ProcessSecondPass(encrypted);
            byte[] decrypted = hhq.hnh(encrypted);

            record = new TimedRecord();
            // The new record is filled in place by the serializer and returned only if no step
            // threw.
            Serializer.Deserialize(decrypted, new Serializable2[1] { record });
        }
        catch
        {
            //Return null
            record = null;
        }
        return record;
    }

    internal GuidTimedRecord ReadPayload(string data)
    {
        bool argument = string.IsNullOrEmpty(data);
        if (argument)
        {
            return null;
        }

        GuidTimedRecord record = null;

        try
        {
            string stateData = GetNextContent(data);
            byte[] encrypted = Base64Codec.hoa(stateData);
            ArrayUtil.hcm(encrypted, 0, encrypted.Length - 1);
            PassProcessor.ProcessSecondPass(encrypted);
            byte[] decrypted = hhq.hnh(encrypted);

            record = new GuidTimedRecord();
            Serializer.Deserialize(decrypted, new Serializable2[1] { record });
        }
        catch
        {
            //Return null
            record = null;
        }
        return record;
    }
}
