namespace Calvobex.GoogleMap.Exceptions
{
	using System;
	using System.Security.Permissions;

	/// <summary>
	/// The exception that is thrown when the map is not initialized.
	/// </summary>
	public class MapNotInitializedException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MapNotInitializedException"/> class.
        /// </summary>
        public MapNotInitializedException()
            : base("The map is not initialized. Abort all actions")
        {

        }
    }
}
