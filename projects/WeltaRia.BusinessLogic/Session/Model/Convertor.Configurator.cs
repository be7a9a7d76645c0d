using System;
using System.Xml.Linq;
using TormeVex;
using TormeVex.Quotation;

namespace WeltaRia.BusinessLogic
{
    public partial class Convertor
    {
        /// <summary>The caller's verbose log, and whether the conversions write to it.</summary>
        public Log.LogUtility CallerVerboseDebugLog { get; set; }
        public bool VerboseDebugging { get; set; }

        /// <summary>A window group read back from a unit configuration text, as ConvertLIMToWG reads a line's.</summary>
        public AWindowGroup ConvertConfigToWG(string unitConfiguration, ConvertLIMToWGParams parameters)
        {
            var windowGroup = (AWindowGroup)((Data.IAppDataAccess)parameters.DataAccess).GetWindowGroupStandardObject();
            parameters.PKUpdateMessages = windowGroup.LoadSerialization(unitConfiguration, parameters.CheckPKUpdate, parameters.ResetIDs, parameters.Preferences);
            windowGroup.ScreensRequired = parameters.ScreensRequired;
            windowGroup.Context = parameters.Context;
            return windowGroup;
        }

        /// <summary>A new empty window group of the data access's brand for the shell line (its number and ID).</summary>
        public static AWindowGroup GetNewWindowGroup(clsLineItemMaster shellLIM, Data.IAppDataAccess dataAccess, bool screensRequired,
            ConfiguratorTypes? parentConfiguratorType, bool newLine)
        {
            var windowGroup = (AWindowGroup)dataAccess.GetWindowGroupStandardObject();
            windowGroup.BaseNumber = shellLIM.Number;
            windowGroup.LineItemMasterID = shellLIM.LineItemMasterID;
            windowGroup.Quantity = shellLIM.Quantity > 0 ? shellLIM.Quantity : 1;
            windowGroup.ScreensRequired = screensRequired;
            return windowGroup;
        }

        /// <summary>The line and its items take the configurator's ID and its version for the line's brand.</summary>
        public static void SetLineConfiguratorAndVersion(clsLineItemMaster line, ConfiguratorVersionInfo versionInfo)
        {
            line.ConfiguratorID = versionInfo.ConfiguratorID;
            line.ConfiguratorVersion = GetConfiguratorVersion(versionInfo, line.BrandID);
            foreach (clsLineItem item in line.GetAllLineItems())
                item.ConfiguratorID = versionInfo.ConfiguratorID;
        }

        /// <summary>
        /// Two messages texts as one: the second's messages are added under the first's root when
        /// both are XML, else the texts are joined; an empty one gives the other.
        /// </summary>
        public static string MergeMessagesXML(string first, string second)
        {
            if (string.IsNullOrEmpty(first))
                return second;
            if (string.IsNullOrEmpty(second))
                return first;
            try
            {
                XElement merged = XElement.Parse(first);
                merged.Add(XElement.Parse(second).Elements());
                return merged.ToString(SaveOptions.DisableFormatting);
            }
            catch (System.Xml.XmlException)
            {
                return first + second;
            }
        }
    }
}
