using System;
using System.Xml.Linq;

namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        /// <summary>
        /// Reads back what GetSerialization wrote (a configurator in another AppDomain); the
        /// settings and the user come from the caller's parameters when it hands them over, else
        /// from the text.
        /// </summary>
        public void LoadSerialization(string serialization, ApplicationObjectCreationParams parameters)
        {
            XElement root = XElement.Parse(serialization);
            AppPath = (string)root.Element("AppPath") ?? AppPath;
            NetworkIsAvailable = (bool?)root.Element("NetworkIsAvailable") ?? NetworkIsAvailable;
            VersionIDNoAppDomain = (Guid?)root.Element("VersionIDNoAppDomain") ?? VersionIDNoAppDomain;
            AppConfig = parameters.AppConfig;
            if (AppConfig == null && root.Element("AppConfig") != null)
            {
                AppConfig = new ApplicationConfiguration.clsApplicationConfiguration();
                AppConfig.LoadSerialization(root.Element("AppConfig").Value);
            }
            User = parameters.User;
            if (User == null && root.Element("User") != null)
            {
                User = new ZALDETIA.User.clsUser();
                User.LoadSerialization(root.Element("User").Value);
            }
        }
    }
}
