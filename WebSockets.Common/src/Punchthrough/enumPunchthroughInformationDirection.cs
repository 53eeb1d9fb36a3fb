/*
 * Direction values naming who sends and who receives the data at each step.
 */
namespace WebSockets.Common.Punchthrough
{
	public enum enumPunchthroughInformationDirection
	{
		unknown,
		clientToRouter,
		routerToClient,
		hostToRouter,
		routerToHost,
		routerToClients
	}
}
