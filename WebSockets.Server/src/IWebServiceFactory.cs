/*
 * Declares how a service is built from one connection's details.
 */
namespace WebSockets.Server
{
	public interface IWebServiceFactory
	{
		IService CreateInstance(ConnectionDetails connectionDetails);
	}
}
