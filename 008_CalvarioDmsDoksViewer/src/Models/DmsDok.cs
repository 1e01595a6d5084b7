/*
 * Item model for one tile: the document, its file path and its 0-based position. IsBitmapSource
 * and FileExists are computed from File on every read.
 */
using Dokumentenmanagement.API;

using System.IO;
using System.Linq;

namespace Calvario.DmsDoksViewer.Models
{
	internal class DmsDok
	{
		#region bitmap source
		/// <summary>
		/// Matched without the leading dot and ignoring case, so "scan.Jpeg" yields "Jpeg", which
		/// matches "JPEG", while "doc.pdf" does not match.
		/// </summary>
		private static string[] _bitmapSourceFileExtensions = new string[]
		{
			"BMP", "DIB",
			"GIF",
			"JPG", "JPEG", "JPE", "JFIF",
			"PNG",
			"TIFF", "TIF"
		};

		/// <summary>
		/// Gibt zurück, ob die Datei einem unterstützten Bild-Format entspricht.
		/// </summary>
		public bool IsBitmapSource
		{
			get
			{
				return (!string.IsNullOrEmpty(File) &&
						_bitmapSourceFileExtensions.Contains(System.IO.Path.GetExtension(File).TrimStart(new char[] { '.' }), System.StringComparer.OrdinalIgnoreCase));
			}
		}
		#endregion

		#region FileExists
		public bool FileExists
		{
			// File.Exists returns false for a null or empty path instead of throwing.
			get { return System.IO.File.Exists(File); }
		}
		#endregion

		#region methods
		/// <summary>
		/// Set by the loader in list order; the viewer's navigation finds tiles by this value.
		/// </summary>
		public int Index
		{
			get;
			set;
		}
		#endregion

		#region methods
		public IDokument Dok
		{
			get;
			set;
		}
		#endregion

		#region methods
		public string File
		{
			get;
			set;
		}
		#endregion

		#region constructors
		public DmsDok()
		{
		}
		#endregion
	}
}
