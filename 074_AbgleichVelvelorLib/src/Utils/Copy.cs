using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace AbgleichVelvelor.Lib.Utils
{
    internal static class Copy
    {
        /// <summary>
        /// Copy a class to another class
        /// </summary>
        public static TTarget Convert<TSource, TTarget>(this TSource sourceItem)
        {
            // A null source yields default(TTarget), so null for reference types.
            if (sourceItem == null) return default;

            // Replace makes deserialization overwrite collections created by a constructor instead
            // of appending to them.
            var settings = new JsonSerializerSettings
            {
                ObjectCreationHandling = ObjectCreationHandling.Replace
            };

            // Round trip through JSON: only members both types serialize under the same names are
            // carried, and the result is a new instance.
            return JsonConvert.DeserializeObject<TTarget>(JsonConvert.SerializeObject(sourceItem, settings));
        }

        /// <summary>
        ///     Kopiert die Properties eines Objektes in ein anderes Objekt,
        ///     gleiche Innere und äussere Klasse und Properties! <br />
        ///     ausgenommeneSpalten werden durch Kommas getrennt übergeben <br />
        /// </summary>
        public static TU CopyPropertiesFiltered<T, TU>(this T source, TU dest, string ausgenommeneSpalten)
        {
            var sourceProps = typeof(T)
                .GetProperties()
                .Where(x => x.CanRead)
                .ToList();
            var destProps = typeof(TU)
                .GetProperties()
                .Where(x => x.CanWrite)
                .ToList();

            // Names are compared trimmed and lowercased, so "Id, Name" skips Id and Name in any
            // casing; a null list throws here.
            var ignore = ausgenommeneSpalten.Split(',').ToList();
            var ignoreFields = new List<string>();
            ignore.ForEach(c => { ignoreFields.Add(c.Trim().ToLower()); });

            // Only properties present on both types with exactly the same name (case-sensitive)
            // are copied.
            foreach (var sourceProp in sourceProps)
                //IGNORIEREN
                if (!ignoreFields.Contains(sourceProp.Name.ToLower()))
                    if (destProps.Any(x => x.Name == sourceProp.Name))
                    {
                        var p = destProps.First(x => x.Name == sourceProp.Name);

                        if (p.CanWrite)
                            try
                            {
                                // A value whose type the target property cannot take is skipped
                                // silently by the empty catch.
                                p.SetValue(dest, sourceProp.GetValue(source, null), null);
                            }
                            catch
                            {
                            }
                    }

            // The same dest instance is returned so calls can be chained.
            return dest;
        }
    }
}
