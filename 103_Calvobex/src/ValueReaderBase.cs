internal abstract class ValueReaderBase
{
    internal abstract StatusCode Parse(ValidatedRecord p0);
}
