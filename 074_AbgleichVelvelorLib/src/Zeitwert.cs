namespace AbgleichVelvelor.Lib
{
    using System = global::System;
    
    [System.CodeDom.Compiler.GeneratedCode("NJsonSchema", "14.0.8.0 (NJsonSchema v11.0.1.0 (Newtonsoft.Json v13.0.0.0))")]
    public class Zeitwert 
    {
        [Newtonsoft.Json.JsonProperty("idZeitwert", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public long IdZeitwert { get; set; }
        
        [Newtonsoft.Json.JsonProperty("idProjekt", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public long IdProjekt { get; set; }
        
        [Newtonsoft.Json.JsonProperty("startZeit", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset StartZeit { get; set; }
        
        [Newtonsoft.Json.JsonProperty("endeZeit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset? EndeZeit { get; set; }
        
        [Newtonsoft.Json.JsonProperty("mitarbeiter", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.Collections.Generic.ICollection<ZeitwertMitarbeiter> Mitarbeiter { get; set; }
        
        [Newtonsoft.Json.JsonProperty("bemerkung", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Bemerkung { get; set; }
        
        [Newtonsoft.Json.JsonProperty("notiz", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Notiz { get; set; }
        
        [Newtonsoft.Json.JsonProperty("taetigkeit", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Taetigkeit { get; set; }
        
        [Newtonsoft.Json.JsonProperty("gpsStart_Latitude", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? GpsStart_Latitude { get; set; }
        
        [Newtonsoft.Json.JsonProperty("gpsStart_Longitude", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? GpsStart_Longitude { get; set; }
        
        [Newtonsoft.Json.JsonProperty("gpsEnde_Latitude", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? GpsEnde_Latitude { get; set; }
        
        [Newtonsoft.Json.JsonProperty("gpsEnde_Longitude", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? GpsEnde_Longitude { get; set; }
        
        [Newtonsoft.Json.JsonProperty("art", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public ZeitArt Art { get; set; }
        
        [Newtonsoft.Json.JsonProperty("lastUpdate", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public System.DateTimeOffset LastUpdate { get; set; }
        
        [Newtonsoft.Json.JsonProperty("lohnartNummer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string LohnartNummer { get; set; }
        
        [Newtonsoft.Json.JsonProperty("firmaNr", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int FirmaNr { get; set; }
        
        [Newtonsoft.Json.JsonProperty("prjNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string PrjNr { get; set; }
        
        [Newtonsoft.Json.JsonProperty("reparatur", Required = Newtonsoft.Json.Required.DisallowNull, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool Reparatur { get; set; }
        
        [Newtonsoft.Json.JsonProperty("posSchluessel", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string PosSchluessel { get; set; }

    }


}
