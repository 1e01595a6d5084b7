internal abstract class ValueParserBase
{
    internal abstract StatusCode TryParse(ValidatedRecord p0, out int p1);
}
