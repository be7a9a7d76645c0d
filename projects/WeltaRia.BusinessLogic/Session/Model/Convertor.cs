using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.WebServicesCommon;
using ZALDETIA.ApplicationConfiguration;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Turns a configured window group into the quote line the configurator hands back: the line
    /// carries the group's text, and each of its mulled groups becomes one line item. A line's
    /// saved group is read back the other way.
    /// </summary>
    public partial class Convertor
    {
        public Convertor(bool noClientStockUnits, ConfiguratorAppObject configuratorAppObject, bool useUXConfigurator)
        {
            NoClientStockUnits = noClientStockUnits;
            ConfiguratorAppObject = configuratorAppObject;
            UseUXConfigurator = useUXConfigurator;
        }

        public bool NoClientStockUnits { get; private set; }
        public ConfiguratorAppObject ConfiguratorAppObject { get; private set; }
        public bool UseUXConfigurator { get; private set; }

        /// <summary>
        /// The line's saved window group, read back from its text on a new group of the brand's
        /// data access (new IDs when the parameters reset them), its units again the line's items;
        /// the load's PK update messages go to the parameters.
        /// </summary>
        public AWindowGroup ConvertLIMToWG(clsLineItemMaster lim, ConvertLIMToWGParams parameters)
        {
            var windowGroup = (AWindowGroup)((Data.IAppDataAccess)parameters.DataAccess).GetWindowGroupStandardObject();
            parameters.PKUpdateMessages = windowGroup.LoadSerialization(lim.UnitConfiguration, parameters.CheckPKUpdate, parameters.ResetIDs, parameters.Preferences);
            // Each unit is again the line item it was converted to (items in the units' order), unless the IDs are reset.
            foreach (clsLineItem item in lim.LineItems.Where(i => !parameters.ResetIDs && i.LineItemOrder > 0 && i.LineItemOrder <= windowGroup.mullWindowGroups.Count))
            {
                windowGroup.mullWindowGroups[item.LineItemOrder - 1].ID = item.LineItemID;
            }
            windowGroup.BaseNumber = lim.Number;
            windowGroup.Quantity = (int)lim.Quantity;
            return windowGroup;
        }

        /// <summary>A new line in place of the shell line (its ID, number and room; with no shell, as WeltaRia.Client's GenerateLineItemMaster passes, a new line numbered as the group), with the mulled groups worked out again when asked.</summary>
        public clsLineItemMaster ConvertWGToLIMForNewLine(clsLineItemMaster shellLIM, AWindowGroup windowGroup, ConfigurationStatus status,
            clsApplicationConfiguration applicationConfiguration, bool isDealerQuoteLine, bool keepOverrideDealerPricing, bool keepOverrideCustomerPricing,
            ConfiguratorVersionInfo versionInfo, Action<clsLineItemMaster> showSpecialOrderForm, string specialDescription, int nextMinorLineNumber,
            InitialConfigurationMethods configurationMethod, bool generateGroupings)
        {
            if (generateGroupings)
            {
                windowGroup.CalcMullWindowGroups(false);
            }
            clsLineItemMaster line = ConvertWGToLIM(shellLIM ?? new clsLineItemMaster(windowGroup.BaseNumber), windowGroup, status, versionInfo, specialDescription, nextMinorLineNumber,
                configurationMethod, keepOverrideDealerPricing, keepOverrideCustomerPricing);
            line.IsDealerQuoteLine = isDealerQuoteLine;
            ShowSpecialOrderForm(line, showSpecialOrderForm);
            return line;
        }

        /// <summary>The edited line made again from its group: its items keep their numbers, and overridden prices when asked.</summary>
        public clsLineItemMaster ConvertWGToLIMForEditLine(clsLineItemMaster oldLIM, AWindowGroup windowGroup, ConfigurationStatus status,
            clsApplicationConfiguration applicationConfiguration, bool keepOverrideDealerPricing, bool keepOverrideCustomerPricing,
            ConfiguratorVersionInfo versionInfo, Action<clsLineItemMaster> showSpecialOrderForm, string specialDescription, int nextMinorLineNumber,
            InitialConfigurationMethods configurationMethod, Action<clsLineItemMaster> displayWarrantyInfo)
        {
            clsLineItemMaster line = ConvertWGToLIM(oldLIM, windowGroup, status, versionInfo, specialDescription, nextMinorLineNumber,
                configurationMethod, keepOverrideDealerPricing, keepOverrideCustomerPricing);
            line.IsDealerQuoteLine = oldLIM.IsDealerQuoteLine;
            ShowSpecialOrderForm(line, showSpecialOrderForm);
            displayWarrantyInfo?.Invoke(line);
            return line;
        }

        /// <summary>The configurator's special order form (null: none) is shown for a line that holds a special order unit.</summary>
        private static void ShowSpecialOrderForm(clsLineItemMaster line, Action<clsLineItemMaster> showSpecialOrderForm)
        {
            if (showSpecialOrderForm != null && line.LineItems.Exists(item => item.SpecialOrderUnit))
            {
                showSpecialOrderForm(line);
            }
        }

        /// <summary>
        /// Keeps the assessment the line was configured from with the line: its text, brand,
        /// configurator and PK versions. When the assessment follows the configuration, its
        /// dimensions first take the configured group's values.
        /// </summary>
        public void SaveAssessmentToConfiguredLine(clsLineItemMaster line, AWindowGroup assessmentWindowGroup, ConfiguratorVersionInfo versionInfo,
            AWindowGroup configuredWindowGroup, bool updateAssessmentBasedOnConfiguration)
        {
            if (assessmentWindowGroup == null)
            {
                return;
            }
            if (updateAssessmentBasedOnConfiguration)
            {
                foreach (Dimension dimension in assessmentWindowGroup.Dimensions)
                {
                    Dimension configured = configuredWindowGroup.Dimensions.Find(d => d.BackendName == dimension.BackendName);
                    if (configured != null)
                    {
                        dimension.Value = configured.Value;
                    }
                }
            }
            int brandID = assessmentWindowGroup.DataAccess.CurrentBrandID;
            int pkVersion = GetPKVersion(versionInfo, assessmentWindowGroup);
            line.TouchQuote.AssessmentUnitConfiguration = assessmentWindowGroup.GetSerialization(false, false, pkVersion, new PKSerializationParams());
            line.TouchQuote.AssessmentBrandID = brandID;
            line.TouchQuote.AssessmentConfiguratorID = versionInfo.ConfiguratorID;
            line.TouchQuote.AssessmentConfiguratorVersion = GetConfiguratorVersion(versionInfo, brandID);
            line.TouchQuote.AssessmentProductKnowledgeVer = pkVersion;
        }

        /// <summary>The line's touch quote grid (its takeoff values) takes the configured size: each entry named after a dimension of the group takes its value.</summary>
        public void SaveTouchQuoteGridToConfiguredLine(clsLineItemMaster line, AWindowGroup windowGroup, NumericDisplayParameters numericDisplayParameters)
        {
            if (line.TouchQuote.TakeoffData == null)
            {
                return;
            }
            foreach (TouchQuoteLineItemMasterTakeoffData entry in line.TouchQuote.TakeoffData)
            {
                Dimension dimension = windowGroup.Dimensions.Find(d => d.BackendName == entry.Name);
                if (dimension != null)
                {
                    entry.NumericValue = (decimal)dimension.Value;
                }
            }
        }

        private clsLineItemMaster ConvertWGToLIM(clsLineItemMaster sourceLIM, AWindowGroup windowGroup, ConfigurationStatus status,
            ConfiguratorVersionInfo versionInfo, string specialDescription, int nextMinorLineNumber, InitialConfigurationMethods configurationMethod,
            bool keepOverrideDealerPricing, bool keepOverrideCustomerPricing)
        {
            int brandID = windowGroup.DataAccess.CurrentBrandID;
            int pkVersion = GetPKVersion(versionInfo, windowGroup);
            clsLineItemMaster line = new clsLineItemMaster(sourceLIM.Number)
            {
                LineItemMasterID = sourceLIM.LineItemMasterID,
                Room = sourceLIM.Room,
                Quantity = windowGroup.Quantity,
                ConfiguratorID = versionInfo.ConfiguratorID,
                ConfiguratorVersion = GetConfiguratorVersion(versionInfo, brandID),
                BrandID = brandID,
                ProductKnowledgeVer = versionInfo.OverallVerionNumber,
                PKVersionNumber = pkVersion,
                InitialConfigurationMethod = configurationMethod,
                UnitConfiguration = windowGroup.GetSerialization(false, false, pkVersion, new PKSerializationParams()),
                TouchQuote = sourceLIM.TouchQuote,
                ConfiguratorClass = sourceLIM.ConfiguratorClass,
            };

            // A next minor number of 1 numbers each item by its place in the group; any other
            // number counts on from it.
            int lineOrder = 0;
            foreach (AMullWindowGroup group in windowGroup.mullWindowGroups)
            {
                lineOrder++;
                clsLineItem oldItem = sourceLIM.GetLineItem(group.ID);
                clsLineItem item = ConvertMullWindowGroup(group, status, versionInfo.ConfiguratorID, line.Room);
                item.LineItemOrder = lineOrder;
                if (oldItem != null)
                {
                    item.Number = oldItem.Number;
                    KeepOverriddenPrices(oldItem, item, keepOverrideDealerPricing, keepOverrideCustomerPricing);
                }
                else if (nextMinorLineNumber == 1)
                {
                    item.Number = lineOrder;
                }
                else
                {
                    item.Number = nextMinorLineNumber++;
                }
                // Each item is the line's quantity of units (a one-item line takes its quantity from its item, as ZALDETIA.UpdatePK and WeltaRia.PKTestHarness read it),
                // its extended dealer price its price times that quantity, as the older part conversion's Convertor sets it (the harness and the quote totals add it up).
                item.Quantity = line.Quantity;
                item.DealerExtendedPrice = item.DealerPrice * item.Quantity;
                line.LineItems.Add(item);
            }
            // The line's drawing is the whole group's, as WeltaRia.Client's new line draws it (the harness's drawing and DXF views read it).
            line.SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(windowGroup.GetPrimeContainers());

            string description = string.IsNullOrEmpty(windowGroup.ShortDescription)
                ? string.Join(", ", line.LineItems.Select(i => i.Description).Where(d => !string.IsNullOrEmpty(d)))
                : windowGroup.ShortDescription;
            line.Description = line.LineItems.Exists(i => i.SpecialOrderUnit) ? specialDescription + " " + description : description;
            return line;
        }

        private static clsLineItem ConvertMullWindowGroup(AMullWindowGroup group, ConfigurationStatus status, Guid configuratorID, string room)
        {
            clsLineItem item = new clsLineItem
            {
                LineItemID = group.ID,
                Quantity = 1,
                Room = room ?? string.Empty,
                ConfiguratorID = configuratorID,
                ConfiguratorType = ConfiguratorTypes.WindowAndDoor,
                ConfigurationStatus = status,
            };
            AVSACommon common = group.CommonDLL;
            if (common != null)
            {
                // The unit is drawn, described and priced first, as WeltaRia.Client's new line runs it.
                group.WrappingDLL?.DrawMe();
                common.DrawMe();
                common.GenerateDescriptions();
                common.Pricing();
                item.SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(group.GetPrimeContainers());
                item.Description = common.ShortDescription ?? string.Empty;
                item.Limitations = Limitations.GetSerialization(group.CalcAllLimitations(true));
                item.LeadTime = group.LeadTime;
                item.PurchasingLeadTime = group.PurchasingLeadTime;
                item.ProductCode = common.ProductCode ?? string.Empty;
                item.CategoryCode = common.CategoryCode;
                item.LineColors = common.LineColors.Cast<string>().ToList();
                item.PackingCharge = common.PackingCharge;
                item.SpecialOrderUnit = common.CustomProcess;
                item.SpecialOrderStatusID = common.SpecialOrderStatusID;
                item.PKNotes = common.PKNotes;
                item.Installable = common.Installable;
                item.OSMCount = common.OSMCount;
                item.InstallationCharge = common.InstallationCharge;
                item.Canceled = common.Cancelled;
                item.CanHaveServiceCharge = common.CanHaveServiceCharge;
                item.ServiceCharge = common.ServiceCharge;
                // Glass count and window count travel in extra-field slots 9 and 8, as WeltaRia.Client puts them.
                item.ExtraFields[9] = common.GlassCount.ToString();
                item.ExtraFields[8] = common.Windows.Count.ToString();
                foreach (clsNameValueVisible modifier in common.PricingModifiers)
                {
                    item.PricingModifiers.Add(new clsNameValueVisible(modifier.Name, modifier.Value, modifier.Visible));
                }
                foreach (clsNameValueVisible modifier in common.CustomerPricingModifiers)
                {
                    item.PricingModifiersCustomer.Add(new clsNameValueVisible(modifier.Name, modifier.Value, modifier.Visible));
                }
                item.CustomerDiscountableAmount = common.CustomerDiscountableAmountMods.Cast<clsNameValueVisible>().Sum(m => (float)m.ValueD);
                foreach (clsNameValueVisible discount in common.Discounts)
                {
                    item.Discounts.Add(new clsNameValueVisible(discount.Name, discount.Value, discount.Visible));
                }
                item.ManufacturerFreight = common.ManufacturerFreight;
                // The dealer price as WeltaRia.Client's CalculatePrice works it: the base price and the price modifiers, less the discounts.
                item.DealerPrice = common.BasePrice + item.PricingModifiers.Sum(m => (float)m.ValueD) - item.Discounts.Sum(d => (float)d.ValueD);
            }
            return item;
        }

        private static void KeepOverriddenPrices(clsLineItem oldItem, clsLineItem item, bool keepOverrideDealerPricing, bool keepOverrideCustomerPricing)
        {
            if (keepOverrideDealerPricing && oldItem.OverrideDealerPrice)
            {
                item.OverrideDealerPrice = true;
                item.DealerPrice = oldItem.DealerPrice;
            }
            if (keepOverrideCustomerPricing && oldItem.OverrideCustomerPrice)
            {
                item.OverrideCustomerPrice = true;
                item.CustomerPrice = oldItem.CustomerPrice;
            }
        }

        private static int GetPKVersion(ConfiguratorVersionInfo versionInfo, AWindowGroup windowGroup)
        {
            int pkVersion;
            if (versionInfo.BrandPKVersions != null && versionInfo.BrandPKVersions.TryGetValue(windowGroup.DataAccess.CurrentBrandID, out pkVersion))
            {
                return pkVersion;
            }
            return windowGroup.DataAccess.PKVersion;
        }

        private static Guid GetConfiguratorVersion(ConfiguratorVersionInfo versionInfo, int brandID)
        {
            Guid version;
            if (versionInfo.BrandConfiguratorVersions != null && versionInfo.BrandConfiguratorVersions.TryGetValue(brandID, out version))
            {
                return version;
            }
            return versionInfo.OverallVersionID;
        }
    }
}
