/*
 * Holds the settings for a SerializedDataProvider data source: a provider type name and its JSON
 * form. InitializeFromDataProvider checks a provider instance by reflection, looking at its
 * assembly name and implemented interfaces. It then serializes the instance with Json.NET and
 * fills both properties. The values are saved through the inherited CreateOrUpdateAsync.
 */
using Newtonsoft.Json;
using System;
using System.Reflection;

namespace evrilix.ReportServer.ClientApi.Objects
{
    public class SerializedDataProviderConfiguration : DataSourceConfiguration
    {
        
        /// <summary>
        /// Filled by InitializeFromDataProvider as the short type name, without the namespace; the
        /// public setter also allows it to be set directly.
        /// </summary>
        public string TypeName { get; set; }

        
        public string JsonData { get; set; }

        internal SerializedDataProviderConfiguration(DataSource parentDataSource) : base(parentDataSource)
        {
        }

        
        /// <summary>
        /// Throws ArgumentNullException on null; it writes JsonData and TypeName only after every
        /// check has passed.
        /// </summary>
        public void InitializeFromDataProvider(object llDataProviderInstance)
        {
            if (llDataProviderInstance == null)
                throw new ArgumentNullException(nameof(llDataProviderInstance));

            var sourceType = llDataProviderInstance.GetType().GetTypeInfo();

            var isLlDataProvider = false;
            var isSerializable = false;

            // ImplementedInterfaces also lists inherited interfaces. Comparing FullName strings
            // means no compile-time reference to the provider library is needed.
            foreach (var t in sourceType.ImplementedInterfaces)
            {
                if (t.FullName == "evrilix.Reporting.DataProviders.IDataProvider")
                    isLlDataProvider = true;

                if (t.FullName == "System.Runtime.Serialization.ISerializable")
                    isSerializable = true;
            }

            // Assembly name test is a prefix match, so any assembly whose name starts with
            // "evrilix.ListLabel" passes.
            var isFromLlAssembly = sourceType.Assembly.GetName().Name.StartsWith("evrilix.ListLabel");

            // The checks run in this order, assembly, then interface, then serializability, and
            // the first one that fails decides which NotSupportedException is thrown.
            if (!isFromLlAssembly)
                throw new NotSupportedException("Only the data providers included in List & Label are supported.");

            if (!isLlDataProvider)
                throw new NotSupportedException("Only List & Label data providers are supported for this data source type (implementing evrilix.Reporting.DataProviders.IDataProvider).");

            if (!isSerializable)
                throw new NotSupportedException("This data provider does not support serialization and therefore may not be used as data source for evrilix Report Server.");

            this.JsonData = JsonConvert.SerializeObject(llDataProviderInstance);
            // Name drops the namespace, so a type A.B.MyProvider is stored as "MyProvider".
            this.TypeName = sourceType.Name;
        }
    }
}
