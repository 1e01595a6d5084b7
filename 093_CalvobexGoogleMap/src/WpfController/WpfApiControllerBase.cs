/*
 * Turns a script prefix and argument values into one call text, has a derived class run it through
 * ExecutInvokeFunctionScriptAsync, and parses the raw string reply. ExecuteScriptAsync is the one
 * path that builds and runs the text, and every typed helper calls it and then converts the
 * result. The argument text is framed by ScriptArgumentsStart, ScriptArgumentQuote,
 * ScriptArgumentSeparator and ScriptArgumentsEnd. The last error text is held in
 * SessionStateContainer under a fixed key.
 */
using Calvobex.GoogleMap.GeoData;
using System;
using System.Globalization;
using System.Text;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.WpfController
{
    internal abstract partial class WpfApiControllerBase
    {
        /// <summary>
        /// Derived classes run the finished call text and return its result as a raw string, which
        /// the helpers below parse.
        /// </summary>
        protected abstract Task<string> ExecutInvokeFunctionScriptAsync(string script);

        private static readonly string ErrorMessageKey = "STEFErrorMessageKey";

        /// <summary>
        /// Only this class can set the value, because the setter is private; reads and writes both
        /// go through SessionStateContainer.
        /// </summary>
        internal static string GetLastError
        {
            get { return SessionStateContainer<string>.GetValue(ErrorMessageKey); }
            private set { SessionStateContainer<string>.SetValue(ErrorMessageKey, value); }
        }

        /// <summary>
        /// Returns its input unchanged, so the LatLng and bounds helpers parse the reply exactly as
        /// it came back.
        /// </summary>
        internal static string GetResultString(string script)
        {
            return script;
        }
        internal static string GetResultObject(string script)
        {
            return script;
        }
        internal static string GetResultArray(string script)
        {
            return script;
        }

        /// <summary>
        /// Escapes each character once in a single pass, so backslashes added for quotes are not
        /// doubled again. Both quote kinds are escaped, as are U+2028 and U+2029, which can break a
        /// JavaScript string literal. Null or empty input is returned as it is.
        /// </summary>
        private static string EscapeScriptArgument(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }

            var builder = new StringBuilder(value.Length);
            foreach (var c in value)
            {
                switch (c)
                {
                    case '\\': builder.Append("\\\\"); break;
                    case '\'': builder.Append("\\'"); break;
                    case '"': builder.Append("\\\""); break;
                    case '\n': builder.Append("\\n"); break;
                    case '\r': builder.Append("\\r"); break;
                    case '\u2028': builder.Append("\\u2028"); break;
                    case '\u2029': builder.Append("\\u2029"); break;
                    default: builder.Append(c); break;
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// For example, a prefix with values (1.5, "a'b") becomes the prefix, then the start text,
        /// then 1.5 and a\'b each inside quotes with the separator between them, then the end text.
        /// A null value adds nothing, leaving an empty quoted argument.
        /// </summary>
        internal async Task<string> ExecuteScriptAsync(string script, params object[] values)
        {
            var resultScript = script;
            resultScript += ScriptArgumentsStart;

            for (int i = 0; i < values.Length; i++)
            {
                resultScript += ScriptArgumentQuote;

                // Doubles and floats use the invariant culture so the decimal point stays '.'.
                // Other types such as decimal fall through to ToString with the current culture.
                if (values[i] is double)
                {
                    var number = (double)values[i];
                    resultScript += number.ToString(CultureInfo.InvariantCulture);
                }
                else if (values[i] is float)
                {
                    var number = (float)values[i];
                    resultScript += number.ToString(CultureInfo.InvariantCulture);
                }
                else
                {
                    resultScript += EscapeScriptArgument(values[i]?.ToString());
                }

                resultScript += ScriptArgumentQuote;

                if (i < values.Length - 1)
                {
                    resultScript += ScriptArgumentSeparator;
                }
            }

            resultScript += ScriptArgumentsEnd;

            var result = await this.ExecutInvokeFunctionScriptAsync(resultScript);

            return result;
        }

        internal async Task<LatLng> ExecuteScriptAsLatLngAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            var latlng = new LatLng(GetResultString(result));

            return latlng;
        }

        internal async Task<LatLng> ExecuteScriptAsNullableLatLngAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            var resultString = GetResultString(result);

            // The LatLngEmpty reply maps to null instead of being parsed.
            LatLng latlng = resultString == ScriptConstants.LatLngEmpty ? null : new LatLng(resultString);

            return latlng;
        }

        internal async Task<LatLngBounds> ExecuteScriptAsBoundsAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            var latlngbounds = new LatLngBounds(GetResultString(result));

            return latlngbounds;
        }

        internal async Task<int> ExecuteScriptAsIntAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            // Uses the current culture, and throws on text that is not an integer.
            var num = int.Parse(result);

            return num;
        }

        internal async Task<double> ExecuteScriptAsDoubleAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            var num = double.Parse(result, System.Globalization.CultureInfo.InvariantCulture);

            return num;
        }

        internal async Task<double?> ExecuteScriptAsNullableDoubleAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            // Any parse failure, including a null reply, is caught and returned as null rather
            // than thrown.
            try
            {
                var num = double.Parse(result, System.Globalization.CultureInfo.InvariantCulture);
                return num;
            }
            catch
            {
                return null;
            }
        }

        internal async Task<bool> ExecuteScriptAsBoolAsync(string script, params object[] values)
        {
            var result = await this.ExecuteScriptAsync(script, values);

            // Accepts "true" or "false" in any letter case, and throws on any other text.
            var TF = bool.Parse(result);

            return TF;
        }
    }
}
