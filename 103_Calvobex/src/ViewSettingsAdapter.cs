/// <summary>
/// Passes Primary and Secondary reads and writes straight to the given ViewSettings, so writes
/// raise its change events.
/// </summary>
internal class ViewSettingsAdapter
{
	internal ViewSettingsAdapter(ViewSettings settings)
	{
		this.settings = settings;
	}

	internal string Primary
	{
		get
		{
			return this.settings.Primary;
		}
		set
		{
			this.settings.Primary = value;
		}
	}

	internal string Secondary
	{
		get
		{
			return this.settings.Secondary;
		}
		set
		{
			this.settings.Secondary = value;
		}
	}

	private readonly ViewSettings settings;
}
