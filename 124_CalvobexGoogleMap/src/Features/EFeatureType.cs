/*
 * Lists map feature kinds by number; several alias names share one value.
 */
namespace Calvobex.GoogleMap.Features
{
	public enum EFeatureType
	{
		Heatmap = 0,
		/// <summary>
		/// Aliases equal Heatmap's value 0, so comparisons cannot tell them apart.
		/// </summary>
		HeatmapLayer = Heatmap,
		FtHeatmap = Heatmap,
		Polyline = 1,
		Polygon = 2,
		Circle = 3,
		FtCircle = Circle,
		Rectangle = 4,
		Icon = 5,
		BubblePin = 0xA,
		FoamPin = 0xB,
		FillPin = FoamPin,
		BallPin = 0xC,
		AdvancedPin = 0xD,
		SvgPin = 0xE,
		GlyphPin = 0xF
	}
}
