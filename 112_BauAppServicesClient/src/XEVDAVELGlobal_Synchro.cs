 
namespace BauAppServices.Client
{
    using System = global::System;
    [System.CodeDom.Compiler.GeneratedCode("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
    public class XEVDAVELGlobal_Synchro
    {
        [Newtonsoft.Json.JsonProperty("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int RecordNr { get; set; }

        [Newtonsoft.Json.JsonProperty("bezugAuf", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string BezugAuf { get; set; }

        [Newtonsoft.Json.JsonProperty("bereich", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Bereich { get; set; }

        [Newtonsoft.Json.JsonProperty("synchronisiertAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset? SynchronisiertAm { get; set; }

        [Newtonsoft.Json.JsonProperty("synchronisiertVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string SynchronisiertVon { get; set; }

        [Newtonsoft.Json.JsonProperty("löschen", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? Löschen { get; set; }

        [Newtonsoft.Json.JsonProperty("firmenNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? FirmenNr { get; set; }
    }
}
