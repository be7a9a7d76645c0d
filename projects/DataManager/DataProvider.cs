/*
 * Picks an IDataAccess implementation by connection type, passing credentials, the URL and four
 * server addresses straight to the Remoting constructor.
 */
using DataManager.DataAccess;

namespace DataManager
{
	public class DataProvider
	{
		public DataProvider()
		{
		}
		
		public static IDataAccess GetInstance(ConnectionType cnType, string user, string password, string url, 
			string sqlServerPPlusIP, string sqlServerBrabeRenIP, string sqlServerIntegration, string sqlServerNonConfigured)
		{
			IDataAccess Instance = null;
			switch(cnType)
			{
				case ConnectionType.Remoting:
					Instance = new RemotingDataAccess(user, password, url, sqlServerPPlusIP, sqlServerBrabeRenIP, sqlServerIntegration, sqlServerNonConfigured);
					break;
				case ConnectionType.WebServices:
					break;
			}
			return Instance;
		}
	}
}
