internal abstract class RecordSerializerBase
{
    internal abstract string FormatEntry(CacheEntry p0);

    internal abstract string FormatRecord(SessionRecord p0);

    internal abstract string FormatSerializableRecord(SerializableRecord p0);

    #region static
    internal static SessionRecord CreateRecord(bool isOnlinePlatform)
    {
        try
        {
            return new SessionRecord
            {
                Label = HardwareIdentifiers.GetMacAddress(),
                IsActive = isOnlinePlatform
            };
        }
        catch
        {
            return null;
        }
    }
    #endregion
}

internal class RecordSerializer : RecordSerializerBase
{
    private DefaultTripleDesCipher _utils;
    internal DefaultTripleDesCipher Reader { get { return _utils; } private set { _utils = value; } }

    internal RecordSerializer()
    {
        CreateReader();

        void CreateReader()
        {
            Reader = new DefaultTripleDesCipher();
        }
    }

    internal override string FormatEntry(CacheEntry a)
    {
        if (a == null) return string.Empty;
        var dj = string.Empty;
        try
        {
            var cl = new Serializable2[1];
            cl[0] = a;
            var cs = Serializer.Serialize(cl);
            var bu = Reader.Encrypt(cs);
            FinalPassProcessor.ProcessThirdPass(bu);
            ArrayUtil.Transform(bu, 0, bu.Length - 1);
            dj = Base64Codec.Encode(bu);
        }
        catch { dj = string.Empty; }
        return dj;
    }

    internal override string FormatRecord(SessionRecord a)
    {
        if (a == null) return string.Empty;
        var dj = string.Empty;
        try
        {
            var cl = new Serializable2[1];
            cl[0] = a;
            var cs = Serializer.Serialize(cl);
            var bu = Reader.Encrypt(cs);
            FinalPassProcessor.ProcessThirdPass(bu);
            ArrayUtil.Transform(bu, 0, bu.Length - 1);
            dj = Base64Codec.Encode(bu);
        }
        catch { dj = string.Empty; }
        return dj;
    }

    internal override string FormatSerializableRecord(SerializableRecord a)
    {
        if (a == null) return string.Empty;
        var dj = string.Empty;
        try
        {
            var cl = new Serializable2[1];
            cl[0] = a;
            var cs = Serializer.Serialize(cl);
            var bu = Reader.Encrypt(cs);
            FinalPassProcessor.ProcessThirdPass(bu);
            ArrayUtil.Transform(bu, 0, bu.Length - 1);
            dj = Base64Codec.Encode(bu);
        }
        catch { dj = string.Empty; }
        return dj;
    }
}
