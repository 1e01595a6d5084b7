/*
 * Names of the multipart form fields that are sent to the shop and read back from the hook
 * request. Each property returns a new instance whose ToString yields the field name.
 */
namespace Calvario.IDSWrapper.Models;

public class IDSFormField
{
    public string Value { get; private set; }

    private IDSFormField(string value)
    {
        Value = value;
    }

    public static IDSFormField Name => new("name_kunde");
    public static IDSFormField Password => new("pw_kunde");
    public static IDSFormField Action => new("action");
    public static IDSFormField Version => new("version");
    public static IDSFormField HookURL => new("hookurl");
    public static IDSFormField Cart => new("warenkorb");

    public override string ToString()
        => Value;
}
