/*
 * Holds one configurator's ids, name, current and new configurator and PK versions with their
 * update flags, working path, action and secondary names.
 */
using System;

namespace ZALDETIA.AutoloaderLib
{
	public struct ConfiguratorStruct
	{
		public Guid ConfiguratorID; 
		public Guid ConfiguratorVersionID;
		public string ConfiguratorName;
		public bool ConfiguratorUpdate;
		public int ConfiguratorVersion; //Current version	
		public int ConfiguratorNewVersion; 
		public bool PKUpdate;
		public int PKVersion;
		public int PKNewVersion;
		public string WorkingPath;
		public ConfiguratorAction Action;
		public string SecondaryConfiguratorName;
		public string SecondaryClassName;
	}
}
