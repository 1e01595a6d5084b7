using System;using System.Collections.Generic;using System.ComponentModel;using System.Linq;using System.Reflection;using Calvario.Mapping.Contract;
namespace Calvario.Mapping{
    /// <seealso cref="Codex.Mapping.Contract.IMapper" />
    public class Mapper: IMapper
    {
        /// <summary>
        /// Maps to dictionary.
        /// </summary>
        /// <typeparam name="TFrom">The type of the t from.</typeparam>
        /// <param name="objFrom">The object from.</param>
        /// <param name="dicTo">The dic to.</param>
        /// <param name="bindingAttr">The binding attribute.</param>
        /// <exception cref="ArgumentNullException">
        /// objFrom
        /// or
        /// dicTo
        /// </exception>
        public static void MapToDictionary<TFrom>(TFrom objFrom, Dictionary<string, object> dicTo ,BindingFlags bindingAttr = BindingFlags.Public | BindingFlags.Instance) {
            //Invalid Input Validation
            if (objFrom == null) {
                throw new ArgumentNullException(nameof(objFrom));
            }
            if (dicTo == null)
            {
                throw new ArgumentNullException(nameof(dicTo));
            }
            // This copies every readable property, indexers excluded, and overwrites any existing
            // keys of the same name. An exception thrown by a getter propagates, and the
            // dictionary may be left partly filled.
            objFrom.GetType().GetProperties(bindingAttr).Where(pi => pi.CanRead && pi.GetIndexParameters().Length == 0).ToList().ForEach(pi => dicTo[pi.Name] = pi.GetValue(objFrom));
        }
        /// <summary>
        /// Maps from dictionary.
        /// </summary>
        /// <typeparam name="TTo">The type of to.</typeparam>
        /// <param name="dicFrom">The dic from.</param>
        /// <param name="objTo">The object to.</param>
        /// <param name="bindingAttr">The binding attribute.</param>
        /// <exception cref="ArgumentNullException">
        /// dicFrom
        /// or
        /// objTo
        /// </exception>
        public static void MapFromDictionary<TTo>(Dictionary<string,object> dicFrom, TTo objTo, BindingFlags bindingAttr = BindingFlags.Public | BindingFlags.Instance) {
            //Invalid Input Validation
            if (dicFrom == null)
            {
                throw new ArgumentNullException(nameof(dicFrom));
            }
            if (objTo == null)
            {
                throw new ArgumentNullException(nameof(objTo));
            }
            // Only writable properties that the flags select can be targets. Read-only ones are
            // never touched.
            var ToProps = objTo.GetType().GetProperties(bindingAttr).Where(pi => pi.CanWrite).ToArray();
            foreach (KeyValuePair<string,object> kvp in dicFrom)
            {
                // The first writable property whose name matches the key, ignoring case, receives
                // the value. Keys that match no property are ignored.
                PropertyInfo p = ToProps.FirstOrDefault(pi => string.Equals(pi.Name, kvp.Key, StringComparison.InvariantCultureIgnoreCase));
                if (p != null)
                {
                    // A null value is written as is. For a non-nullable value-type property,
                    // reflection stores the type's default.
                    if (kvp.Value == null) p.SetValue(objTo, kvp.Value);
                    else if (kvp.Value.GetType() == p.PropertyType || Nullable.GetUnderlyingType(p.PropertyType) != null && kvp.Value.GetType()== Nullable.GetUnderlyingType(p.PropertyType) 
                        || p.PropertyType.IsAssignableFrom(kvp.Value.GetType()) || TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(p.PropertyType))
                    {
                        object v = kvp.Value;
                        // Convert.ChangeType runs only when the runtime type differs from the
                        // exact property type. A Nullable<T> target may throw, because ChangeType
                        // does not accept Nullable types.
                        if (p.PropertyType!= kvp.Value.GetType() && TypeDescriptor.GetConverter(kvp.Value.GetType()).CanConvertTo(p.PropertyType))
                        v= v is IConvertible ? Convert.ChangeType(v, p.PropertyType) : TypeDescriptor.GetConverter(kvp.Value.GetType()).ConvertTo(v, p.PropertyType);
                        p.SetValue(objTo, v);
                    }
                    //Convert DateTime to DateTimeOffset
                    else if (kvp.Value is DateTime && (p.PropertyType == typeof(DateTimeOffset) || Nullable.GetUnderlyingType(p.PropertyType) != null && Nullable.GetUnderlyingType(p.PropertyType) == typeof(DateTimeOffset)))
                    {
                        DateTime val = (DateTime)kvp.Value;
                        // The offset is the local zone's offset at that instant, so it follows
                        // daylight saving. A DateTime of kind Utc gets offset zero, since the
                        // DateTimeOffset constructor rejects any other offset for a Utc value.
                        p.SetValue(objTo, new DateTimeOffset(val, val.Kind == DateTimeKind.Utc ? TimeSpan.Zero : TimeZoneInfo.Local.GetUtcOffset(val)));
                    }
                    //Convert DateTimeOffset to DateTime
                    else if (kvp.Value is DateTimeOffset && (p.PropertyType == typeof(DateTime) || Nullable.GetUnderlyingType(p.PropertyType) != null && Nullable.GetUnderlyingType(p.PropertyType) == typeof(DateTime)))
                    {
                        DateTimeOffset val = (DateTimeOffset)kvp.Value;
                        // This converts to the machine's local time and drops the offset. For
                        // example, 12:00 +00:00 read on a machine at +02:00 becomes 14:00 local.
                        p.SetValue(objTo, val.LocalDateTime);
                    }
                    //IgnoreConversion if fails
                }
            }
        }
        /// <summary>
        /// Maps the specified object from.
        /// </summary>
        /// <typeparam name="TFrom">The type of from.</typeparam>
        /// <typeparam name="TTo">The type of to.</typeparam>
        /// <param name="objFrom">The object from.</param>
        /// <param name="objTo">The object to.</param>
        /// <param name="bindingAttr">The binding attribute.</param>
        /// <exception cref="ArgumentNullException">
        /// objFrom
        /// or
        /// objTo
        /// </exception>
        public static void Map<TFrom,TTo>(TFrom objFrom, TTo objTo, BindingFlags bindingAttr = BindingFlags.Public | BindingFlags.Instance)
        {
            //Invalid Input Validation
            if (objFrom == null)
            {
                throw new ArgumentNullException(nameof(objFrom));
            }
            if (objTo == null)
            {
                throw new ArgumentNullException(nameof(objTo));
            }
            // Create Dictionary containing TFrom Properties and then Map To
            Dictionary<string, object> Temp = new Dictionary<string, object>();
            // The source goes through a temporary dictionary, so names are matched the same way as
            // in MapFromDictionary, and the same flags apply to both sides.
            MapToDictionary(objFrom, Temp, bindingAttr);
            MapFromDictionary(Temp, objTo, bindingAttr);
        }
        /// <summary>
        /// Implementation of IMapper Map
        /// </summary>
        /// <typeparam name="TFrom">The type of from.</typeparam>
        /// <typeparam name="TTo">The type of to.</typeparam>
        /// <param name="objFrom">The object from.</param>
        /// <param name="objTo">The object to.</param>
        public void Map<TFrom,TTo>(TFrom objFrom, TTo objTo)
        {
            // This uses the same public instance flags as the static defaults.
            Map(objFrom, objTo, BindingFlags.Public | BindingFlags.Instance);
        }
    }
}
