/*
 * The kind of change a configurator is asked to make, with None as the default.
 */
namespace ZALDETIA.AutoloaderLib
{
	public enum ConfiguratorAction
	{
		None,
		New,
		Edit,
		UpdateVersion
	}
	
}
