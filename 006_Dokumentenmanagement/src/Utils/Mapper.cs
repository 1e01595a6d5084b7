/*
 * Copies property values between objects and name-keyed dictionaries by reflection. Reading fills
 * a dictionary under the exact property names. Writing looks up each key among the writable
 * properties ignoring case, assigns compatible values, converts others where a type converter
 * allows it, and turns DateTime and DateTimeOffset into each other. Object-to-object mapping
 * chains the two through an intermediate dictionary, so source and target only need matching
 * property names.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace Dokumentenmanagement.Utils
{
    public class Mapper
    {
        /// <summary>
        /// Copies every readable property but indexers into the dictionary by name, overwriting existing keys;
        /// DeclaredOnly by default skips inherited properties.
        /// </summary>
        public static void Map(object objFrom, Dictionary<string, object> dicTo, BindingFlags bindingAttr = BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly)
        {
            if (objFrom == null) { throw new ArgumentNullException(nameof(objFrom)); }
            if (dicTo == null) { throw new ArgumentNullException(nameof(dicTo)); }

            objFrom.GetType().GetProperties(bindingAttr).Where(pi => pi.CanRead && pi.GetIndexParameters().Length == 0).ToList().ForEach(pi =>
            {
                dicTo[pi.Name] = pi.GetValue(objFrom, null);
            });
        }

        public static void Map(Dictionary<string, object> dicFrom, object objTo, BindingFlags bindingAttr = BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly)
        {
            if (dicFrom == null) { throw new ArgumentNullException(nameof(dicFrom)); }
            if (objTo == null) { throw new ArgumentNullException(nameof(objTo)); }
            // Only writable properties are candidates; keys with no matching property are ignored.
            var piToArray = objTo.GetType().GetProperties(bindingAttr).Where(pi => pi.CanWrite).ToArray();
            foreach (KeyValuePair<string, object> kvp in dicFrom)
            {
                // If several properties differ only by case, the first one found is used.
                PropertyInfo piTo = piToArray.FirstOrDefault(pi => string.Equals(pi.Name, kvp.Key, StringComparison.InvariantCultureIgnoreCase));
                if (piTo != null)
                {
                    // A null value is written without any type check.
                    if (kvp.Value == null)
                    {
                        piTo.SetValue(objTo, kvp.Value, null);
                    }
                    else if ((kvp.Value.GetType() == piTo.PropertyType || (Nullable.GetUnderlyingType(piTo.PropertyType) != null && kvp.Value.GetType() == Nullable.GetUnderlyingType(piTo.PropertyType)) || piTo.PropertyType.IsAssignableFrom(kvp.Value.GetType()) || TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(piTo.PropertyType)))
                    {
                        // A value gets here if its type matches exactly, matches a nullable's
                        // underlying type, is assignable, or its type converter reports it can
                        // convert to the property type.
                        object convertedValue = kvp.Value;
                        // Conversion runs only when the types differ and a converter exists;
                        // IConvertible values go through Convert.ChangeType, so the int 5 written
                        // to a string property becomes "5".
                        if (piTo.PropertyType != kvp.Value.GetType() & TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(piTo.PropertyType))
                        {
                            convertedValue = convertedValue is IConvertible ? Convert.ChangeType(convertedValue, piTo.PropertyType) : TypeDescriptor.GetConverter(kvp.Value.GetType()).ConvertTo(convertedValue, piTo.PropertyType);
                        }
                        piTo.SetValue(objTo, convertedValue, null);
                    }
                    else
                    {
                        // Values that pass none of the tests are dropped silently, except DateTime
                        // and DateTimeOffset going to a property of the other type, plain or
                        // nullable.
                        if (kvp.Value is DateTime)
                        {
                            if (piTo.PropertyType == typeof(DateTimeOffset) || (Nullable.GetUnderlyingType(piTo.PropertyType) != null && Nullable.GetUnderlyingType(piTo.PropertyType) == typeof(DateTimeOffset)))
                            {
                                var value = (DateTime)kvp.Value;
                                // DateTime to DateTimeOffset uses the local time zone offset at
                                // that moment unless the kind is Utc, so an unspecified DateTime
                                // meant as UTC is shifted.
                                DateTimeOffset convertedValue = new DateTimeOffset(value);
                                piTo.SetValue(objTo, convertedValue, null);
                                continue;
                            }
                        }
                        else if (kvp.Value is DateTimeOffset)
                        {
                            if (piTo.PropertyType == typeof(DateTime) || (Nullable.GetUnderlyingType(piTo.PropertyType) != null && Nullable.GetUnderlyingType(piTo.PropertyType) == typeof(DateTime)))
                            {
                                var value = (DateTimeOffset)kvp.Value;
                                // Converts to the machine's local time: 12:00 +00:00 read on a
                                // machine at +02:00 becomes 14:00.
                                DateTime convertedValue = value.LocalDateTime;
                                piTo.SetValue(objTo, convertedValue, null);
                                continue;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Both steps use the same binding flags, so with the default DeclaredOnly inherited
        /// properties are neither read nor written.
        /// </summary>
        public static void Map(object objFrom, object objTo, BindingFlags bindingAttr = BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly)
        {
            if (objFrom == null) { throw new ArgumentNullException(nameof(objFrom)); }
            if (objTo == null) { throw new ArgumentNullException(nameof(objTo)); }
            Dictionary<string, object> propertyValues = new Dictionary<string, object>();
            // Goes through a dictionary so the source can be any type, anonymous types included.
            Map(objFrom, propertyValues, bindingAttr);//objFrom could be anonymous type
            Map(propertyValues, objTo, bindingAttr);
        }
    }
}
