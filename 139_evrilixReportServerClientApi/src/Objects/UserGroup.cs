using static evrilix.ReportServer.ClientApi.Services.UserGroupService;

namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents a user group that can be the source of security settings.
	/// </summary>
	public class UserGroup
	{
		/// <summary>
		/// Gets the internal ID of the user group.
		/// </summary>
		public string Id { get; internal set; }

		/// <summary>
		/// Gets and sets the name of the user group.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Copies the ID and name from the server entry; the ID can only be changed inside the
		/// library.
		/// </summary>
		internal UserGroup(UserGroupEntry userGroupDto)
		{
			Id = userGroupDto.GroupId;
			Name = userGroupDto.Name;
		}

		/// <summary>
		/// Returns the name of the user group.
		/// </summary>
		/// <returns>Name of the user group.</returns>
		public override string ToString()
		{
			// Returns null when the group has no name.
			return Name;
		}
	}
}
