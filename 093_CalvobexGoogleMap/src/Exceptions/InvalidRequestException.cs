namespace Calvobex.GoogleMap.Exceptions
{
	using System;
	using System.Security.Permissions;

	/// <summary>
	/// The exception that is thrown when the request is not vilid.
	/// </summary>
	public class InvalidRequestException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InvalidRequestException"/> class.
        /// </summary>
        public InvalidRequestException()
            : base("The request was invalid")
        {

        }
    }
}
