/*
 * Holds the base address the client passes to the generated service client.
 */
namespace BauAppServices.Client
{
	public class BauAppServicesConfiguration
	{
		public string Endpoint { get; set; }

		public BauAppServicesConfiguration()
		{
		}
	}
}
