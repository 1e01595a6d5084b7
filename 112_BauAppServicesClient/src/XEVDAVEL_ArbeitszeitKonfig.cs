 
namespace BauAppServices.Client
{
    using System = global::System;
    [System.CodeDom.Compiler.GeneratedCode("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
    public class XEVDAVEL_ArbeitszeitKonfig
    {
        [Newtonsoft.Json.JsonProperty("recordNr", Required = Newtonsoft.Json.Required.Always, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int RecordNr { get; set; }

        [Newtonsoft.Json.JsonProperty("zeitLock", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? ZeitLock { get; set; }

        [Newtonsoft.Json.JsonProperty("gpsTrackingInterval", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? GpsTrackingInterval { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_1", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Pause_1 { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_2", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Pause_2 { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_3", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Pause_3 { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_4", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string Pause_4 { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_1_Dauer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Pause_1_Dauer { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_2_Dauer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Pause_2_Dauer { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_3_Dauer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Pause_3_Dauer { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_4_Dauer", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public int? Pause_4_Dauer { get; set; }

        [Newtonsoft.Json.JsonProperty("pauseAuto", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? PauseAuto { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitSommerMo", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitSommerMo { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitSommerDi", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitSommerDi { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitSommerMi", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitSommerMi { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitSommerDo", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitSommerDo { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitSommerFr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitSommerFr { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitSommerSa", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitSommerSa { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitWinterMo", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitWinterMo { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitWinterDi", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitWinterDi { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitWinterMi", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitWinterMi { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitWinterDo", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitWinterDo { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitWinterFr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitWinterFr { get; set; }

        [Newtonsoft.Json.JsonProperty("arbeitszeitWinterSa", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public double? ArbeitszeitWinterSa { get; set; }

        [Newtonsoft.Json.JsonProperty("sommerStart", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        [Newtonsoft.Json.JsonConverter(typeof(DateFormatConverter))]
        public System.DateTimeOffset? SommerStart { get; set; }

        [Newtonsoft.Json.JsonProperty("sommerEnde", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        [Newtonsoft.Json.JsonConverter(typeof(DateFormatConverter))]
        public System.DateTimeOffset? SommerEnde { get; set; }

        [Newtonsoft.Json.JsonProperty("adresseGPS", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string AdresseGPS { get; set; }

        [Newtonsoft.Json.JsonProperty("projektDelete", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? ProjektDelete { get; set; }

        [Newtonsoft.Json.JsonProperty("ueberstundenLohnartNr", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public string UeberstundenLohnartNr { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_1_Abwaehlbar", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? Pause_1_Abwaehlbar { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_2_Abwaehlbar", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? Pause_2_Abwaehlbar { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_3_Abwaehlbar", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? Pause_3_Abwaehlbar { get; set; }

        [Newtonsoft.Json.JsonProperty("pause_4_Abwaehlbar", Required = Newtonsoft.Json.Required.Default, NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public bool? Pause_4_Abwaehlbar { get; set; }
    }
}
