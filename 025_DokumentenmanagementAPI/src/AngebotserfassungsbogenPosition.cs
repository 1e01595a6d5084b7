/*
 * Plain settable data holder for one position row, identified by Nummer and Zeile and carrying
 * descriptive text fields.
 */
namespace Dokumentenmanagement.API
{
	public class AngebotserfassungsbogenPosition : IAngebotserfassungsbogenPosition
	{	
		public string LeistNr { get; set; }
		public string Mengeneinheit { get; set; }
		public int Nummer { get; set; }
		public int Zeile { get; set; }
		public string Bezeichnung { get; set; }
	}
}
