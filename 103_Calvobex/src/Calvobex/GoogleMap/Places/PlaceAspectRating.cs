namespace Calvobex.GoogleMap.Places
{
	/// <summary>Represents an aspect of the place, and can have a type identifier and score.</summary>
	public class PlaceAspectRating
	{
		/// <summary>Gets or sets the aspect rating.</summary>
		/// <value>The aspect rating.</value>
		/// <remarks>0 (poor) to 3 (excellent) for describing the place.</remarks>
		public int? Rating { get; set; }

		/// <summary>Gets or sets the aspect type.</summary>
		/// <value>The aspect type.</value>
		public string Type { get; set; }
	}
}
