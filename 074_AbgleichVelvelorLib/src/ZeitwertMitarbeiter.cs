namespace AbgleichVelvelor.Lib
{
    using System = global::System;
    
    [System.CodeDom.Compiler.GeneratedCode("NJsonSchema", "14.0.8.0 (NJsonSchema v11.0.1.0 (Newtonsoft.Json v13.0.0.0))")]
    public class ZeitwertMitarbeiter 
    {
        [Newtonsoft.Json.JsonProperty("idMitarbeiter", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public long IdMitarbeiter { get; set; }
        
        [Newtonsoft.Json.JsonProperty("idZeitwert", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public long IdZeitwert { get; set; }
        
        [Newtonsoft.Json.JsonProperty("mitarbeitername", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Mitarbeitername { get; set; }
        
        [Newtonsoft.Json.JsonProperty("mitarbeiternummer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Mitarbeiternummer { get; set; }

    }
}
