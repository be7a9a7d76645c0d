using System;
using System.Linq;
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

        /// <summary>
        /// The line already in the quote made again from its group, as an edited line is: its items
        /// keep their numbers and, when asked, overridden prices, and for a BOM their units' bills of
        /// materials; the assessment it was configured from is kept with it unless the group is the assessment.
        /// </summary>
        public clsLineItemMaster ConvertWGToLIMForExistingLine(clsLineItemMaster oldLIM, AWindowGroup windowGroup, bool priceLockingFlag, bool generateGroupings,
            bool syncSpecialOrderBOM, bool generateSpecialBOM, bool copyLM, bool combinedUpdateAndChangeForAlternate, bool generateBOMForClientMachine,
            ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration applicationConfiguration, bool keepOverrideDealerPricing, bool keepOverrideCustomerPricing,
            ConfiguratorVersionInfo versionInfo, string specialDescription, int nextMinorLineNumber, InitialConfigurationMethods configurationMethod,
            bool keepLineNumbersOnCopy, MultiBrandDataAccess allDataAccess, bool forBOMGeneration, AWindowGroup assessment, bool primaryWindowGroupIsAssessment,
            bool updateAssessmentBasedOnConfiguration, NumericDisplayParameters numericDisplayParameters)
        {
            clsLineItemMaster line = ConvertWGToLIM(oldLIM, windowGroup, ConfigurationStatus.Configured, versionInfo, specialDescription, nextMinorLineNumber,
                configurationMethod, keepOverrideDealerPricing, keepOverrideCustomerPricing);
            line.IsDealerQuoteLine = oldLIM.IsDealerQuoteLine;
            if (forBOMGeneration)
            {
                // Each item keeps its unit's bill of materials, which the line's multi-level BOM reads.
                foreach (AMullWindowGroup unit in windowGroup.mullWindowGroups.Where(m => m.CommonDLL != null && line.GetLineItem(m.ID) != null))
                {
                    line.GetLineItem(unit.ID).BOMXML = BusinessLogicDEC.GetUnitBOM(unit).ToString(SaveOptions.DisableFormatting);
                }
            }
            if (assessment != null && !primaryWindowGroupIsAssessment)
            {
                SaveAssessmentToConfiguredLine(line, assessment, versionInfo, windowGroup, updateAssessmentBasedOnConfiguration);
            }
            return line;
        }

        /// <summary>Each unit of the group generates its bill of materials; the group's bill of materials, unit by unit.</summary>
        public string GenerateBOMXml(AWindowGroup windowGroup)
        {
            foreach (AMullWindowGroup group in windowGroup.mullWindowGroups)
            {
                group.GenerateBOM();
            }
            return BusinessLogicDEC.GetMultiBOMXML(windowGroup);
        }

        /// <summary>
        /// The line's item descriptions generated again by their units (in the language now set),
        /// each item taking its unit's, and the line's description from them; false when an item
        /// has no unit in the group.
        /// </summary>
        public bool TranslateLineDescriptions(clsLineItemMaster lineItemMaster, AWindowGroup windowGroup)
        {
            foreach (clsLineItem item in lineItemMaster.LineItems)
            {
                AMullWindowGroup group = windowGroup.mullWindowGroups.Find(m => m.ID == item.LineItemID);
                if (group == null || group.CommonDLL == null)
                {
                    return false;
                }
                group.CommonDLL.GenerateDescriptions();
                item.Description = group.CommonDLL.ShortDescription ?? string.Empty;
            }
            lineItemMaster.Description = string.IsNullOrEmpty(windowGroup.ShortDescription)
                ? string.Join(", ", lineItemMaster.LineItems.Select(i => i.Description).Where(d => !string.IsNullOrEmpty(d)))
                : windowGroup.ShortDescription;
            return true;
        }
    }
}
