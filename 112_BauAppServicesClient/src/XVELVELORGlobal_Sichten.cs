 
namespace BauAppServices.Client
{
    using System = global::System;
    [System.CodeDom.Compiler.GeneratedCode("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
    public class XVELVELORGlobal_Sichten
    {
        [Newtonsoft.Json.JsonProperty("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int RecordNr { get; set; }

        [Newtonsoft.Json.JsonProperty("firmenNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? FirmenNr { get; set; }

        [Newtonsoft.Json.JsonProperty("firmenname", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Firmenname { get; set; }

        [Newtonsoft.Json.JsonProperty("firmen", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Firmen { get; set; }

        [Newtonsoft.Json.JsonProperty("sAdres", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SAdres { get; set; }

        [Newtonsoft.Json.JsonProperty("sArchi", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SArchi { get; set; }

        [Newtonsoft.Json.JsonProperty("sInter", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SInter { get; set; }

        [Newtonsoft.Json.JsonProperty("sKunde", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SKunde { get; set; }

        [Newtonsoft.Json.JsonProperty("sLiefe", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SLiefe { get; set; }

        [Newtonsoft.Json.JsonProperty("sArtik", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SArtik { get; set; }

        [Newtonsoft.Json.JsonProperty("sLeist", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? SLeist { get; set; }

        [Newtonsoft.Json.JsonProperty("projek", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Projek { get; set; }

        [Newtonsoft.Json.JsonProperty("repara", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Repara { get; set; }

        [Newtonsoft.Json.JsonProperty("nachka", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Nachka { get; set; }

        [Newtonsoft.Json.JsonProperty("statis", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Statis { get; set; }

        [Newtonsoft.Json.JsonProperty("lagerd", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Lagerd { get; set; }

        [Newtonsoft.Json.JsonProperty("mitarb", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Mitarb { get; set; }

        [Newtonsoft.Json.JsonProperty("waren", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Waren { get; set; }

        [Newtonsoft.Json.JsonProperty("bearbeitetWer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string BearbeitetWer { get; set; }

        [Newtonsoft.Json.JsonProperty("bearbeitetWann", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset? BearbeitetWann { get; set; }

        [Newtonsoft.Json.JsonProperty("angelegtWer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string AngelegtWer { get; set; }

        [Newtonsoft.Json.JsonProperty("angelegtWann", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset? AngelegtWann { get; set; }

        [Newtonsoft.Json.JsonProperty("abgleichCloud", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? AbgleichCloud { get; set; }
    }
}
