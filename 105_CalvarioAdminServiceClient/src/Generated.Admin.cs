/*
 * Holds one registration record as a Newtonsoft.Json data contract, where each property's
 * attribute fixes its JSON member name and how null or missing values are handled. Aside from the
 * id, every member is optional, so partial payloads deserialize with absent fields left null.
 */
namespace Calvario.AdminServiceClient {
	
	using System = global::System;
	
	
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("NJsonSchema", "14.1.0.0 (NJsonSchema v11.0.2.0 (Newtonsoft.Json v13.0.0.0))")]
	public class Registrierungsdaten 
	{
		
		/// <summary>
		/// Required.Always makes deserialization throw if "id" is missing, rather than silently
		/// leaving 0; the null-ignore setting never applies to a non-nullable int.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("id", Required=Newtonsoft.Json.Required.Always, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public int Id { get; set; }

		/// <summary>
		/// The JSON name must match the payload spelling exactly, so keep it unchanged even when
		/// renaming the property.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("registierungsdatenGuid", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public string RegistierungsdatenGuid { get; set; }

		[Newtonsoft.Json.JsonPropertyAttribute("codexKundeGuid", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public string CodexKundeGuid { get; set; }

		/// <summary>
		/// Nullable so a missing number stays null instead of 0, and null is omitted when
		/// serializing.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("firmenNr", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public int? FirmenNr { get; set; }

		[Newtonsoft.Json.JsonPropertyAttribute("mitarbeiterGuid", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public string MitarbeiterGuid { get; set; }

		[Newtonsoft.Json.JsonPropertyAttribute("mitarbeiterName", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public string MitarbeiterName { get; set; }

		[Newtonsoft.Json.JsonPropertyAttribute("regCode", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public string RegCode { get; set; }

		/// <summary>
		/// DateTimeOffset keeps the offset sent in the JSON date string.
		/// </summary>
		[Newtonsoft.Json.JsonPropertyAttribute("regCodeAblaufdatum", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public global::System.DateTimeOffset? RegCodeAblaufdatum { get; set; }

		[Newtonsoft.Json.JsonPropertyAttribute("benutzerNameVorschlag", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public string BenutzerNameVorschlag { get; set; }

		[Newtonsoft.Json.JsonPropertyAttribute("erstellDatum", Required=Newtonsoft.Json.Required.Default, NullValueHandling=Newtonsoft.Json.NullValueHandling.Ignore)]
		public global::System.DateTimeOffset? ErstellDatum { get; set; }

	}
	
}
