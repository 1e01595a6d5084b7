using System.Drawing;

/// <summary>
/// A color together with a text.
/// </summary>
internal class ColorLabel
{
    /// <summary>
    /// The color.
    /// </summary>
    public Color Color { get; set; }

    /// <summary>
    /// The text.
    /// </summary>
    public string Text { get; set; }

    /// <summary>
    /// Hash code.
    /// </summary>
    /// <returns>Hash code.</returns>
    public override int GetHashCode()
    {
        var hash = Color.GetHashCode() ^ Text.GetHashCode();
        return hash;
    }
}
