 
namespace BauAppServices.Client
{
    using System = global::System;
    [System.CodeDom.Compiler.GeneratedCode("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
    public class XEVDAVELGlobal_ArtikelLeistungen
    {
        [Newtonsoft.Json.JsonProperty("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int RecordNr { get; set; }

        [Newtonsoft.Json.JsonProperty("firmenNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? FirmenNr { get; set; }

        [Newtonsoft.Json.JsonProperty("posArt", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string PosArt { get; set; }

        [Newtonsoft.Json.JsonProperty("nr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Nr { get; set; }

        [Newtonsoft.Json.JsonProperty("kurztext", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Kurztext { get; set; }

        [Newtonsoft.Json.JsonProperty("mengeneinheit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Mengeneinheit { get; set; }

        [Newtonsoft.Json.JsonProperty("erstelltAm", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset? ErstelltAm { get; set; }

        [Newtonsoft.Json.JsonProperty("erstelltVon", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string ErstelltVon { get; set; }

        [Newtonsoft.Json.JsonProperty("gruppe", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Gruppe { get; set; }

        [Newtonsoft.Json.JsonProperty("lfdNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? LfdNr { get; set; }

        [Newtonsoft.Json.JsonProperty("bezeichnung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Bezeichnung { get; set; }
    }
}
