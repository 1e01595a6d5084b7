/*
 * Resolves which page the web content switched to, from either of two callback channels: the
 * URL-navigation handler passes the request URI, and the scripting handler passes a JSON string.
 * Both constructors end in an AdeApi.GetLocationCallbackValue overload and set only Location.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;

namespace Brineria.Ade.Api
{
    public class AdeApiCallbackLocationEventArgs : EventArgs
    {
        public AdeApiCallbackLocationEventArgs(Uri uri)
        {
            var loc = AdeApi.GetLocationCallbackValue(uri);
            Location = loc;
        }

        public AdeApiCallbackLocationEventArgs(string jsonString)
        {
            // The JSON is expected to be an object with a "location" string member. Malformed
            // input throws from ReadObject, and a null string throws from GetBytes.
            using(var stream = new System.IO.MemoryStream(Encoding.UTF8.GetBytes(jsonString)))
            {
                var jsonSer = new DataContractJsonSerializer(typeof(LocationParams));
                var locationParams = (LocationParams)jsonSer.ReadObject(stream);
                Location = AdeApi.GetLocationCallbackValue(locationParams.Location);
            }
        }

        [DataContract]
        private class LocationParams
        {
            [DataMember(Name="location")]
            public string Location
            {
                get;
                set;
            }
        }

        public AdeLocation Location
        {
            get;
            private set;
        }
    }
}
