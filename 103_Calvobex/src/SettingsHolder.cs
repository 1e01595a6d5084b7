/// <summary>
/// Shares one ViewSettings object with every caller; setting Instance changes nothing.
/// </summary>
internal static class SettingsHolder
{
	internal static ViewSettings Instance
	{
		get
		{
			return SettingsHolder.instance;
		}
		set
		{
		}
	}

	private static readonly ViewSettings instance = new ViewSettings();
}
