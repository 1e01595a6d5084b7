/*
 * Pairs one cluster size option with a color, starting from Five and its default color from the
 * lookup. Describe joins the option's two-digit name with the color's CSV output. Draw uses the
 * option's size factor from ClusterSizeLookup to paint a filled circle and then five rings around
 * it that grow and fade.
 */
using System.Drawing;
using System.Text;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;

internal class ClusterColorEntry
{
    internal const string Name = "Cluster";

    internal ClusterSizeOption SizeOption { get; set; }
    internal CalvobexColor Color { get; set; }

    internal ClusterColorEntry()
    {
        SizeOption = ClusterSizeOption.Five;
        Color = ClusterSizeLookup.GetClusterColor(SizeOption);
    }

    internal virtual void CopyFrom(object obj)
    {
        var clusterColorEntry = obj as ClusterColorEntry;
        if (clusterColorEntry == null) return;

        SizeOption = clusterColorEntry.SizeOption;
        Color = clusterColorEntry.Color;
    }

    public override int GetHashCode()
    {
        var hashCode = SizeOption.GetHashCode();
        hashCode = hashCode ^ Color.GetHashCode();
        return hashCode;
    }

    internal string Describe()
    {
        var stringBuilder = new StringBuilder();
        stringBuilder.Append("");
        stringBuilder.Append("");
        stringBuilder.Append(SizeOption.GetDisplayName());
        stringBuilder.Append("");
        stringBuilder.Append(Color.CsvOutput());

        return stringBuilder.ToString();
    }

    internal void Draw(Graphics graphics)
    {
        var outerRadius = ClusterSizeLookup.GetSizeFactor(SizeOption);
        // With a size factor of 40, the offset is 10 and the filled circle spans 10 to 30 on both
        // axes.
        var offset = outerRadius / 4;

        using (var brush = new SolidBrush(CalvobexColor.ConvertToDrawingColor(Color)))
        {
            graphics.FillEllipse(brush, (float)offset, (float)offset, (float)(offset * 2), (float)(offset * 2));
        }

        // For a factor of 40, each ring widens by about 1.33 and the pen is 4 wide.
        var borderRadius = outerRadius / 30;
        var borderColorAlpha = (byte) 128;
        double innerRadius = 4;
        var borderWidth = outerRadius / 10;

        for (var index = 0; index < 5; index++)
        {
            innerRadius += borderRadius;
            // Alpha goes 98, 68, 38, 8 and then 0, because Max stops it from going below zero
            // before the byte cast.
            borderColorAlpha = (byte)System.Math.Max(0, borderColorAlpha - 30);

            using (var brush = new SolidBrush(CalvobexColor.ConvertToDrawingColor(CalvobexColor.From(borderColorAlpha, Color))))
            using (var pen = new Pen(brush, (float)borderWidth))
            {
                // The rectangle's corner and size both grow with innerRadius, so each pass draws a
                // larger ring.
                graphics.DrawArc(pen, (float)(offset - innerRadius), (float)(offset - innerRadius), (float)((offset + innerRadius) * 2), (float)((offset + innerRadius) * 2), 0, 360);
            }
        }
    }
}
