/*
 * Plain settable data holder recording who checked a document out, when, and from which computer
 * and program.
 */
using System;

namespace Dokumentenmanagement.API
{
	public class DokumentCheckout : IDokumentCheckout
	{
		public DateTime? AusgechecktAm{ get; set; }
		public string AusgechecktDurch{ get; set; }
		public string Computer{ get; set; }
		public string DokumentGUID{ get; set; }
		public string Programm { get; set; }		
	}
}
