namespace Calvobex.GoogleMap.Exceptions
{
	using System;
	using System.Security.Permissions;

	/// <summary>
	/// The exception that is thrown when the layer data file is not supported.
	/// </summary>
	public class DataNotSupportedException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataNotSupportedException"/> class.
        /// </summary>
        public DataNotSupportedException()
            : base("The data file is not supported")
        {

        }

        public DataNotSupportedException(string message)
            : base(message)
        {
        }
    }
}
