/// <summary>
/// Holds a fixed text string inside a LockedValue and exposes it read-only.
/// </summary>
internal class LabelBox
{
	internal LabelBox(string text)
	{
		this.text = new LockedValue<string>(text);
	}

	internal string Text
	{
		get
		{
			return this.text.Value;
		}
	}

	private readonly LockedValue<string> text;
}
