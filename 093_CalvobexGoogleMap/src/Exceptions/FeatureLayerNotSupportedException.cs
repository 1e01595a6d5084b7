namespace Calvobex.GoogleMap.Exceptions
{
	using System;
	using System.Security.Permissions;


	/// <summary>
	/// The exception that is thrown when the layer is not supported.
	/// </summary>
	public class FeatureLayerNotSupportedException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FeatureLayerNotSupportedException"/> class.
        /// </summary>
        public FeatureLayerNotSupportedException()
            : base("The layer is not supported")
        {

        }
    }
}
