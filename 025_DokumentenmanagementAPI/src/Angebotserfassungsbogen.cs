/*
 * Plain settable data holder pairing a Bezeichnung text with a Nummer.
 */
namespace Dokumentenmanagement.API
{
	public class Angebotserfassungsbogen : IAngebotserfassungsbogen
	{
		public string Bezeichnung { get; set; }
		public int Nummer { get; set; }
	}
}
