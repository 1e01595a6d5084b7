/*
 * Named action codes held as string values. Each static property builds a new instance, so compare
 * by Value or ToString, not by reference.
 */
namespace Calvario.IDSWrapper.Models;

public class IDSAction
{
    public string Value { get; private set; }

    private IDSAction(string value)
    {
        Value = value;
    }

    public static IDSAction WKS => new("WKS");
    public static IDSAction AS => new("AS");
    public static IDSAction SV => new("SV");
    public static IDSAction LI => new("LI");
    public static IDSAction WKE => new("WKE");
    public static IDSAction ADL => new("ADL");

    public override string ToString()
        => Value;
}
