using System;
using System.Collections.Generic;
using System.IO;

namespace Dokumentenmanagement.Utils
{
	/// <summary>
	/// Renders pages of a PDF as JPG files (document preview), with PDFtoImage (PDFium).
	/// </summary>
	public static class PdfToJpgConverter
	{
		/// <summary>
		/// Renders the pages vonSeite..bisSeite (1-based) into zielVerzeichnis and returns the JPG paths; dpi 0 takes the renderer's default.
		/// </summary>
		public static List<string> Convert(string pdfDatei, string zielVerzeichnis, int vonSeite, int bisSeite, int dpi)
		{
			var ergebnis = new List<string>();
			Directory.CreateDirectory(zielVerzeichnis);
			var options = dpi > 0 ? new PDFtoImage.RenderOptions(Dpi: dpi) : default;
			using (var pdf = File.OpenRead(pdfDatei))
			{
				int seiten = PDFtoImage.Conversion.GetPageCount(pdf, leaveOpen: true);
				for (int seite = Math.Max(1, vonSeite); seite <= Math.Min(bisSeite, seiten); seite++)
				{
					string jpg = Path.Combine(zielVerzeichnis, Path.GetFileNameWithoutExtension(pdfDatei) + "_" + seite + "_" + Guid.NewGuid().ToString("N") + ".jpg");
					pdf.Position = 0;
					using (var ziel = File.Create(jpg))
						PDFtoImage.Conversion.SaveJpeg(ziel, pdf, leaveOpen: true, page: seite - 1, options: options);
					ergebnis.Add(jpg);
				}
			}
			return ergebnis;
		}
	}
}
