/*
 * Members each dynamically created service panel must provide; the loader assigns every settable
 * property from its config entry.
 */
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.RemoteServicesManager
{
	public interface IRemoteServiceClientControl
	{
		clsApplicationObject AppObject {set;}
		string DisplayName{get;set;}
		string IPAddress{get;set;}
		int TCPPort{get;set;}
		string ServerName{get;set;}
        string VisibleSecuritySetting { get; set; }
		void RefreshData();
	}
}
