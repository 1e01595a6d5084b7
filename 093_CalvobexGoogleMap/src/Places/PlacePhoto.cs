using System.Collections.Generic;
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Places
{
	/// <summary>
	/// Contains the parameters of a photo entity
	/// </summary>
	public class PlacePhoto
	{
		/// <summary>
		/// Height of the photo
		/// </summary>
		public int? Height { get; set; }

		/// <summary>
		/// Contains any required attributions
		/// </summary>
		public List<string> HtmlAttributions { get; set; }

		/// <summary>
		/// Width of the photo
		/// </summary>
		public int? Width { get; set; }

		public string Url { get; set; }

		/// <summary>
		/// Parameters of the photo entity
		/// </summary>
		/// <param name="height">Height of the photo</param>
		/// <param name="htmlAttributions">Contains any required attributions</param>
		/// <param name="width">Width of the photo</param>
		/// <param name="url">url of the photo to reference</param>
		public PlacePhoto(int? height, List<string> htmlAttributions, int? width, string url)
		{
			Height = height;
			HtmlAttributions = htmlAttributions;
			Width = width;
			Url = url;
		}

		/// <summary>
		/// Reads one photo from reply text at the given nesting level. Only positions 0, 2, 5 and 6
		/// are used; any position holding the null marker leaves its property null.
		/// </summary>
		internal PlacePhoto(string json, uint level)
		{
			var separators = Characters.getSeparators(level);
			var parsedAttributes = Characters.getParsedAttributes(json, separators);
			int? height;
			if (parsedAttributes[0] != Characters.strNullJson)
			{
				height = Characters.parseInt(parsedAttributes[0]);
			}
			else
			{
				height = null;
			}
			Height = height;
			if (parsedAttributes[2] != Characters.strNullJson)
			{
				HtmlAttributions = new List<string>();
				// Attributions are a nested list, so they are parsed two levels deeper than the
				// photo itself.
				Characters.parseList(HtmlAttributions, parsedAttributes[2], level + 2);
			}
			else
			{
				// Null here means the reply held no list, which is not the same as an empty list.
				HtmlAttributions = null;
			}
			int? width;
			if (parsedAttributes[5] != Characters.strNullJson)
			{
				width = Characters.parseInt(parsedAttributes[5]);
			}
			else
			{
				width = null;
			}
			Width = width;
			// The URL is taken as raw attribute text.
			Url = ((parsedAttributes[6] != Characters.strNullJson) ? Characters.getUnparsedAttributeText(parsedAttributes[6]) : null);
		}
	}
}
