/*
 * Turns the JSON parameter string of an Export or DragStart scripting callback into typed event
 * data. The constructor deserializes it into the private ExportParams contract, converts the
 * source text through AdeApi and copies the position unchanged.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;

namespace Brineria.Ade.Api
{
    public class AdeApiCallbackExportEventArgs : EventArgs
    {
        public AdeApiCallbackExportEventArgs(string jsonString)
        {
            // A null jsonString makes GetBytes throw before any parsing. Malformed JSON makes
            // ReadObject throw, so the raising handler never gets an instance.
            using(var stream = new System.IO.MemoryStream(Encoding.UTF8.GetBytes(jsonString)))
            {
                var jsonSer = new DataContractJsonSerializer(typeof(ExportParams));
                var exportParams = (ExportParams)jsonSer.ReadObject(stream);
                ExportSource = AdeApi.GetExportSourceCallbackValue(exportParams.Source);
                Position = exportParams.Position;
            }
        }

        [DataContract]
        private class ExportParams
        {
            /// <summary>
            /// A missing "position" member leaves Position at 0, because DataContract members are
            /// optional by default.
            /// </summary>
            [DataMember(Name = "source")]
            public string Source
            {
                get;
                set;
            }

            [DataMember(Name = "position")]
            public int Position
            {
                get;
                set;
            }
        }

        public AdeExportSource ExportSource
        {
            get;
            private set;
        }

        public int Position
        {
            get;
            private set;
        }
    }
}
