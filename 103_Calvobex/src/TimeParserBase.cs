internal abstract class TimeParserBase
{
    internal abstract StatusCode TryParseTime(ValidatedRecord p0,
        out int p1);
}
