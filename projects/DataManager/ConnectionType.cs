/*
 * Lists the transports a data-access object can be built for.
 */
namespace DataManager
{
	public enum ConnectionType
	{
		Remoting = 0,
		WebServices = 1,
	}
}
