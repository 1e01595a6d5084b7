/*
 * Copies values between objects and string-keyed dictionaries by reflection. The object-to-object
 * overload first reads the source's readable, non-indexed properties into a dictionary, then
 * writes them into the target's writable properties that have a matching name, so both steps share
 * one set of binding flags. Names are matched ignoring case on the write side. Keys with no
 * matching property and values that cannot be made to fit are skipped without error. The default
 * DeclaredOnly flag leaves out inherited properties.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace AbgleichVelvelor.Lib.Utils
{
    internal class Mapper
    {
        /// <summary>
        /// Map
        /// </summary>
        public static void Map(object objFrom, Dictionary<string, object> dicTo, BindingFlags bindingAttr = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public)
        {
            //prüfen
            if (objFrom == null) throw new ArgumentNullException("objFrom");
            if (dicTo == null) throw new ArgumentNullException("dicTo");

            //map objFrom to dicTo
            objFrom.GetType().GetProperties(bindingAttr).Where(pi => pi.CanRead && pi.GetIndexParameters().Length == 0).ToList().ForEach(pi =>
            {
                // The indexer overwrites any existing entry with the same name, so an earlier
                // value in the dictionary is replaced.
                dicTo[pi.Name] = pi.GetValue(objFrom, null);
            });
        }

        /// <summary>
        /// Map
        /// </summary>
        public static void Map(Dictionary<string, object> dicFrom, object objTo, BindingFlags bindingAttr = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public)
        {
            //prüfen
            if (dicFrom == null) throw new ArgumentNullException("dicFrom");
            if (objTo == null) throw new ArgumentNullException("objTo");

            //map
            PropertyInfo[] destProperties = objTo.GetType().GetProperties(bindingAttr).Where(pi => pi.CanWrite).ToArray();

            foreach (var kvp in dicFrom)
            {
                // If two properties differ only in case, the first one found receives the value.
                PropertyInfo destination = destProperties.FirstOrDefault(pi => string.Equals(pi.Name, kvp.Key, StringComparison.InvariantCultureIgnoreCase));

                if (destination != null)
                {
                    if (kvp.Value == null)
                    {
                        destination.SetValue(objTo, kvp.Value, null);
                    }
                    else if (kvp.Value.GetType() == destination.PropertyType
                        || (Nullable.GetUnderlyingType(destination.PropertyType) != null && kvp.Value.GetType() == Nullable.GetUnderlyingType(destination.PropertyType))  //nullable
                        || destination.PropertyType.IsAssignableFrom(kvp.Value.GetType())
                        || TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(destination.PropertyType))
                    {
                        // The tests run in this order: exact type, underlying type of a Nullable,
                        // assignable type, then a TypeDescriptor converter.
                        object newValue = kvp.Value;

                        //wenn TypeDescriptor funktioniert, ersetzen.
                        if (destination.PropertyType != kvp.Value.GetType() && TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(destination.PropertyType))
                        {
                            // Convert.ChangeType fails for Nullable targets, throwing out of Map.
                            newValue = newValue is IConvertible ? Convert.ChangeType(newValue, destination.PropertyType) : TypeDescriptor.GetConverter(kvp.Value.GetType()).ConvertTo(newValue, destination.PropertyType);
                        }

                        // Reference-type values are assigned as they are; nothing is cloned.
                        destination.SetValue(objTo, newValue, null);
                    }

                    //DateTimeOffset problem
                    else
                    {
                        // Reached only when the value's type cannot be made to fit; only DateTime
                        // and DateTimeOffset are bridged here, and every other mismatch is
                        // dropped.
                        if (kvp.Value is DateTime)
                        {
                            if (destination.PropertyType == typeof(DateTimeOffset)
                            || (Nullable.GetUnderlyingType(destination.PropertyType) != null && Nullable.GetUnderlyingType(destination.PropertyType) == typeof(DateTimeOffset)))
                            {
                                DateTime dt = (DateTime)kvp.Value;
                                // A DateTime that is not UTC is read as local time, e.g. 12:00 in summer in UTC+2
                                // becomes 12:00 +02:00.
                                DateTimeOffset dto = new(dt);
                                destination.SetValue(objTo, dto, null);
                            }
                        }
                        else if (kvp.Value is DateTimeOffset)
                        {
                            if (destination.PropertyType == typeof(DateTime)
                            || (Nullable.GetUnderlyingType(destination.PropertyType) != null && Nullable.GetUnderlyingType(destination.PropertyType) == typeof(DateTime)))
                            {
                                var dto = (DateTimeOffset)kvp.Value;
                                // LocalDateTime converts to the machine's time zone and drops the
                                // offset, e.g. 10:00 +00:00 on a UTC+2 machine becomes 12:00 with
                                // Kind Local.
                                var dt = dto.LocalDateTime;
                                destination.SetValue(objTo, dt, null);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Map
        /// </summary>
        public static void Map(object objFrom, object objTo, BindingFlags bindingAttr = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public)
        {
            //prüfen
            if (objFrom == null) throw new ArgumentNullException("objFrom");
            if (objTo == null) throw new ArgumentNullException("objTo");

            //map
            Dictionary<string, object> dic = new();
            Map(objFrom, dic, bindingAttr);
            // The source's property names decide what is copied, so the two objects can be of
            // unrelated types that share property names.
            Map(dic, objTo, bindingAttr);
        }
    }
}
