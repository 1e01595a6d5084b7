// Stand-in for the HttpMultipartParser package (not served here), with the members 050 IDSWrapper calls: parses a
// multipart/form-data body into its form fields (name and text; a part with a file name is a field as well).
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace HttpMultipartParser
{
    public class ParameterPart
    {
        public ParameterPart(string name, string data) { Name = name; Data = data; }
        public string Name { get; }
        public string Data { get; }
    }

    public class MultipartParseException : System.Exception
    {
        public MultipartParseException(string message) : base(message) { }
    }

    public class MultipartFormDataParser
    {
        public List<ParameterPart> Parameters { get; } = new List<ParameterPart>();

        public static async Task<MultipartFormDataParser> ParseAsync(Stream stream, string boundary, Encoding encoding)
        {
            string body = await new StreamReader(stream, encoding).ReadToEndAsync();
            string delimiter = "--" + boundary;
            if (!body.StartsWith(delimiter)) throw new MultipartParseException("Unable to determine boundary: the body does not start with it.");
            var parser = new MultipartFormDataParser();
            foreach (string part in body.Split(new[] { delimiter }, System.StringSplitOptions.None))
            {
                int headerEnd = part.IndexOf("\r\n\r\n");
                if (headerEnd < 0) continue;
                var name = Regex.Match(part.Substring(0, headerEnd), "name=\"?([^\";\r\n]*)\"?");
                if (!name.Success) throw new MultipartParseException("A part has no name in its Content-Disposition.");
                string data = part.Substring(headerEnd + 4);
                // Every named part lands in Parameters in this stub, file parts included, unlike
                // the library, which puts parts with a file name into Files.
                parser.Parameters.Add(new ParameterPart(name.Groups[1].Value, data.EndsWith("\r\n") ? data.Substring(0, data.Length - 2) : data));
            }
            return parser;
        }
    }
}
