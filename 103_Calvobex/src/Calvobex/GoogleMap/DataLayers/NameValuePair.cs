/*
 * Holds a name and a value as strings, both empty until set.
 */
namespace Calvobex.GoogleMap.DataLayers
{
    public class NameValuePair
    {
        public string Name { get; set; } = string.Empty;
        public string Value { get; set; } = string.Empty;
    }
}
