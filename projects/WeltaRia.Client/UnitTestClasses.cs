/*
 * Gathers the user, security XML, a cloned quote, client details, per-vendor backend client data,
 * promotions, preference groups and product filter rule sets in one Load call, and keeps them in
 * fields. SetupConfigurator then pushes those fields into a configurator, either as live objects
 * through IConfiguratorNoDomain or as serialized strings through IConfigurator. Load must run
 * before SetupConfigurator, because SetupConfigurator dereferences the user and client information
 * that Load fills. While loading, Load points the application object's data access and user at the
 * chosen user, and restores the originals in a finally block. ConfiguratorStructPP adds display
 * text for negative PKVersion values and a typed Clone.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.AccessoryProductGroups;
using TormeVex.AccessoryProtect;
using TormeVex.Brands;
using TormeVex.Catalog;
using static TormeVex.Client;
using TormeVex.ConfiguratorPart;
using TormeVex.ConfiguratorRoutines;
using TormeVex.EngineeredCustomer;
using TormeVex.EnhancedTiers;
using TormeVex.ExcludeOption;
using TormeVex.FiltrationCriteria;
using TormeVex.OrderRouting;
using TormeVex.Quotation;
using TormeVex.RuleEngine;
using TormeVex.SpecialOrderUnits;
using TormeVex.SpecialOrderUnits.UnitTests;
using TormeVex.Utilities;
using ZALDETIA.IConfigurator;
using ZALDETIA.Interface;
using ZALDETIA.LocalDataAccess;
using WeltaRia.ClassForStorage;
using WeltaRia.ClassForStorage.UnitTests;
using WeltaRia.C4CInterfaceAutomationLibrary;
using WeltaRia.CommonRoutines;
using WeltaRia.ConfigAction;
using WeltaRia.FracturePages;
using WeltaRia.GlassCalculator;
using WeltaRia.ParadigmOrderIntegration;
using WeltaRia.ParadigmPlusProductFiltering;
using WeltaRia.Parts;
using WeltaRia.ProductPricing;
using WeltaRia.ProductPricing.NestedAssemblies;
using WeltaRia.Reporting.ReportClasses;
using WeltaRia.TierTable;
using WeltaRia.UnitTests.Default;
using WeltaRia.UnitTests.SpecialOrderUnit;
using WeltaRia.WebExportClasses;
using LibXL;
using PKParts.Core.UnitTests.PartsConfiguratorMode.Common;
using ZALDETIA.User;
using ZALDETIA.ProgrammingPoints;
using TormeVex.Promotions;
using ZALDETIA.Common.PropertyManager.Sync;
using ZALDETIA.MainControllerControlLibrary;
using WeltaRia.WebService.UnitTests.UnitTestingTools;
using TormeVex.ServiceAddresses;
using WeltaRia.WebCommon;
using ZALDETIA.PricingPerformance;
using WeltaRia.ProductFiltering;
using WeltaRia.AccessoryProtect;
using ZALDETIA.RaptorDataAccess;
using PerformanceUnitTestObjectModel.PriceAndQuote;
using UnitTest.NewFeaturesUnitTest.RequirementProductItem;
using WeltaRia.Interface;
using TormeVex.LineItemMasterAndDetail;
using ZALDETIA.DataBaseManager;
using WeltaRia.ProductFiltering.UnitTests.Default;
using UnitTest.ReportFiltering;

namespace WeltaRia
{
   public class PreloadedUserClientQuote
   {
      /// <summary>
      /// Either the user passed to Load or one read from UserObject.xml. It is never null after a
      /// Load that finished.
      /// </summary>
      private clsUser m_oUser;
      /// <summary>
      /// Snapshot of the user's ConfiguratorSecurityXML taken at the end of the user step of Load.
      /// SetupConfigurator always passes it to the configurator as UserXML.
      /// </summary>
      private string m_sConfiguratorSecurityXML;
      /// <summary>
      /// Clone of the quote, taken after its price book fields were overwritten, so it carries the
      /// price book chosen for this load. It stays null when no quote is given.
      /// </summary>
      private clsQuotation m_oQuoteClone;
      /// <summary>
      /// Set only when an application object is given. SetupConfigurator skips the app config
      /// entirely while this is null.
      /// </summary>
      private clsApplicationConfiguration m_oCPAppConfig;
      private TormeVex.ClientInformationPassedToConfigurator m_oClientInfo;
      /// <summary>
      /// Promotions stored under the empty-string key of the per-vendor promotion dictionary.
      /// TryGetValue leaves this null when that key is absent.
      /// </summary>
      private AppliedPromotionList m_oNonVendorTotalPromos;
      /// <summary>
      /// Keyed by vendor BackendName. It stays null unless a client ID was given and at least one
      /// active vendor exists.
      /// </summary>
      private Dictionary<string, ConfiguratorInfoByPKVendor> m_oInfoByVendor;
      private TormeVex.PreferenceGroupList m_oPrefGroups;
      /// <summary>
      /// Loaded only for a non-empty client ID. Otherwise it stays null and is not sent to the
      /// configurator.
      /// </summary>
      private TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSets m_oCPFRSets;

      /// <summary>
      /// Assigned only when the quote has ConfiguratorPreferences. CreateConfigurator reads it only
      /// when preferences are allowed.
      /// </summary>
      public TormeVex.Preferences.clsPreferencesList QuotePreferences { get; set; }

      /// <summary>
      /// Resolves the user first, then the quote and price book, then the promotions, then the
      /// client (or an empty client), then each vendor's backend client, then the preference
      /// groups. When the client ID is non-empty, or a quote is given, appObject is dereferenced
      /// without a null check. A repeated Load overwrites the fields it reaches, but vendor data
      /// and filter sets from an earlier load remain when the new client ID is empty.
      /// </summary>
      public void Load(PKToolsConfig toolsConfig, clsApplicationObject appObject, clsQuotation quote, clsUser user, Guid clientID, clsPriceBook priceBook, DateTime discountEffectiveDate, clsLineItemMaster lineItemMaster, ProgrammingPoints.AProgrammingPoints programmingPoints)
      {
         //because this load routine can load the user / client information, it needs to wrap these calls in exception handlers to undo the changes made

         Guid lUserIDorig = Guid.Empty;
         // The original user ID and user are captured here so the finally block can put them back,
         // even when a lookup throws.
         clsUser lUserOrig = null;

         if (appObject != null)
         {
            m_oCPAppConfig = appObject.AppConfig;
            lUserIDorig = appObject.DataAccess.UserID;
            lUserOrig = appObject.User;
         }

         try
         {
            // With no usable user, the user is read from XML files in the override path or the
            // application startup folder.
            if (user == null || user.UserID == Guid.Empty)
            {
               string lNetLocalPath = UnitTestHelperRoutines.GetPathToUserXML(toolsConfig);
               string lUserPath = Path.Combine(lNetLocalPath, "UserObject.xml");
               if (File.Exists(lUserPath))
               {
                  m_oUser = new clsUser();
                  m_oUser.LoadSerialization(File.ReadAllText(lUserPath));
               }
               else
               {
                  // Fallback user with an empty ID and the name "Unknown", used when
                  // UserObject.xml is absent.
                  m_oUser = new clsUser();
                  m_oUser.UserID = Guid.Empty;
                  m_oUser.UserName = "Unknown";
               }
               string lSecurityPath = Path.Combine(lNetLocalPath, "UserSecurity.xml");
               // The security file is optional. When it is missing, ConfiguratorSecurityXML keeps
               // whatever the new or deserialized user already holds.
               if (File.Exists(lSecurityPath))
               {
                  m_oUser.ConfiguratorSecurityXML = File.ReadAllText(lSecurityPath);
               }
            }
            else
            {
               m_oUser = user;
               if (appObject != null)
               {
                  //we need to tell the data access object who the user is because we need to use it to get security information
                  // - this also should handle when loading a repricing thread because we use the quote's user to load the quote before calling this method
                  appObject.DataAccess.UserID = m_oUser.UserID;
                  appObject.User = m_oUser;

                  m_oUser.SecurityXML = appObject.DataAccess.GetUserSecurity();
                  m_oUser.ConfiguratorSecurityXML = appObject.DataAccess.GetUserClientSecurity(clientID);
               }
            }

            // This runs after both branches, so it picks up security from either the XML file or
            // the data access calls.
            m_sConfiguratorSecurityXML = m_oUser.ConfiguratorSecurityXML;

            if (quote != null)
            {
               //we need to update the quote's PB values to match what we are using for this line item
               if (priceBook != null)
               {
                  quote.PriceBook = priceBook.ID;
                  quote.PriceBookBackendName = priceBook.BackendName;
               }
               else
               {
                  // Without a price book, the quote is reset to ID 0 and an empty backend name,
                  // and the clone taken next inherits those values.
                  quote.PriceBook = 0;
                  quote.PriceBookBackendName = String.Empty;
               }

               // The clone must come after the price book update, or the configurator would
               // receive the quote's old price book.
               m_oQuoteClone = quote.SmartClone(false, false);

               if (quote.ConfiguratorPreferences != null)
               {
                  this.QuotePreferences = quote.ConfiguratorPreferences;
               }
            }

            Dictionary<string, AppliedPromotionList> lPromosByVendor;
            if (quote != null)
            {
               // Promotions are grouped by vendor backend name for the quote's line item master,
               // or for Guid.Empty when there is no line item master.
               lPromosByVendor = quote.BuildTotalPromotionInformationForConfigurator(appObject.DataAccess.GetAllBrands(false), (lineItemMaster == null ? Guid.Empty : lineItemMaster.LineItemMasterID));
            }
            else
            {
               lPromosByVendor = new Dictionary<string, AppliedPromotionList>();
            }

            // The empty-string entry holds promotions not tied to any vendor. They are later sent
            // under the null vendor key.
            lPromosByVendor.TryGetValue(string.Empty, out m_oNonVendorTotalPromos);

            if (clientID == Guid.Empty)
            {
               //create an empty client information object, because there is nothing to look up
               m_oClientInfo = new ClientInformationPassedToConfigurator();
               m_oClientInfo.CreateEmptyData();
            }
            else
            {
               // The client's default shipping ID is used for the main client lookup, and again at
               // the next step to find backend ship IDs per vendor.
               Guid lShipIDToday = appObject.DataAccess.GetIDForDefaultShippingAddress(clientID);
               m_oClientInfo = appObject.DataAccess.GetClientInformationPassedToConfigurator(clientID, lShipIDToday, true, discountEffectiveDate, true, new List<int>());

               // ShippingInfo receives the database shipping data before the optional clearing
               // below, so it keeps that data even when DatabaseShippingInfo is nulled.
               m_oClientInfo.ClientInfo.ShippingInfo = m_oClientInfo.ClientInfo.DatabaseShippingInfo;

               //clear this data out if we aren't loading it properly because the loading the updated prices into the current instance caused issues
               if (!appObject.AppConfig.RunConfiguratorAfterShippingChanges)
               {
                  m_oClientInfo.ClientInfo.DatabaseShippingInfo = null;
               }

               m_oCPFRSets = appObject.LocalDataAccess.LoadCentralizedProductFilterSets(clientID, m_oClientInfo.ClientInfo.Groupings, null);

               WeltaRia.WebCommon.PKVendorList lVendors = appObject.DataAccess.GetActivePKVendors(true);
               // When there are no active vendors, m_oInfoByVendor stays null and
               // SetupConfigurator sends only the non-vendor promotions.
               if (lVendors.Count > 0)
               {
                  Guid lBackendClientID = Guid.Empty;
                  m_oInfoByVendor = new Dictionary<string, ConfiguratorInfoByPKVendor>();
                  // Both backend lookups are keyed by the integer vendor ID. They are fetched
                  // once, before the loop, and reused for every vendor.
                  Dictionary<int, Guid> lBackendClientIDs = appObject.DataAccess.GetPKVendorClientIDs(clientID);
                  Dictionary<int, Guid> lBackendShipIDs = appObject.DataAccess.GetPKVendorClientShipIDs(lShipIDToday);
                  foreach (WeltaRia.WebCommon.PKVendor lVendor in lVendors)
                  {
                     //Do Client Mapping if needed
                     ProgrammingPoints.CustomPKVendorClientMappingOutputParameters lMappingOutput = new ProgrammingPoints.CustomPKVendorClientMappingOutputParameters();
                     ProgrammingPoints.CustomPKVendorClientMappingInputParameters lMappingInput = new ProgrammingPoints.CustomPKVendorClientMappingInputParameters(m_oQuoteClone, appObject, lVendor, clientID, lShipIDToday);
                     // Without programming points, the freshly constructed output object is used
                     // as is for the mapping checks below.
                     if (programmingPoints != null)
                     {
                        lMappingOutput = programmingPoints.UpdatePKVendorClientMapping(lMappingInput);
                     }

                     ZALDETIA.IDataAccess.IDataAccess lDataAccess = appObject.DataAccess.GetPKVendorDataAccess(lVendor);
                     // Vendors without their own data access are skipped and get no entry.
                     if (lDataAccess != null)
                     {
                        // A vendor is loaded when it has a stored backend client ID or a mapped
                        // client ID. When TryGetValue fails, lBackendClientID is set to Guid.Empty
                        // until the mapping override replaces it.
                        if (lBackendClientIDs.TryGetValue(lVendor.ID, out lBackendClientID) || lMappingOutput.MappedClientID != Guid.Empty)
                        {
                           Guid lBackendShipID;
                           if (!lBackendShipIDs.TryGetValue(lVendor.ID, out lBackendShipID))
                           {
                              // Without a stored backend ship ID, the vendor's own data access
                              // supplies the default shipping address for the backend client ID
                              // known at this point.
                              lBackendShipID = lDataAccess.GetIDForDefaultShippingAddress(lBackendClientID);
                           }

                           //Override backend client and Ship ID if needed
                           if(lMappingOutput.MappedClientID != Guid.Empty)
                           {
                              // A non-empty mapped client ID replaces the stored backend client
                              // ID. Under the same condition, the ship ID is replaced with the
                              // mapped ship ID on the next step.
                              lBackendClientID = lMappingOutput.MappedClientID;
                           }

                           if(lMappingOutput.MappedClientID!= Guid.Empty)
                           {
                              lBackendShipID = lMappingOutput.MappedShipID;
                           }

                           // Only the date part of the discount date is passed for backend
                           // clients, while the main client lookup receives the full DateTime.
                           TormeVex.ClientInformationPassedToConfigurator lBackendClientInfo = lDataAccess.GetClientInformationPassedToConfigurator(lBackendClientID, lBackendShipID, true, discountEffectiveDate.Date, false, new List<int>());

                           lBackendClientInfo.ClientInfo.ShippingInfo = lBackendClientInfo.ClientInfo.DatabaseShippingInfo;

                           AppliedPromotionList lNonFormulaPromotions;
                           // When the vendor has no promotion entry, the non-formula promotions
                           // stay null.
                           lPromosByVendor.TryGetValue(lVendor.BackendName, out lNonFormulaPromotions);

                           ConfiguratorInfoByPKVendor lInfo = new ConfiguratorInfoByPKVendor(lBackendClientInfo.ClientInfo, lBackendClientInfo.Discounts, lBackendClientInfo.Promotions, lNonFormulaPromotions);
                           // Dictionary.Add throws ArgumentException if two loaded vendors share a
                           // BackendName. The finally block still restores the user.
                           m_oInfoByVendor.Add(lVendor.BackendName, lInfo);
                        }
                     }
                  }
               }
            }

            if (appObject != null)
            {
               // Takes the first parent client ID, or Guid.Empty when the list is null or empty.
               Guid lParentIDToday = m_oClientInfo.ClientInfo.ParentClientIDs != null && m_oClientInfo.ClientInfo.ParentClientIDs.Count > 0 ? m_oClientInfo.ClientInfo.ParentClientIDs[0].ID : Guid.Empty;
               m_oPrefGroups = appObject.RetrievePreferenceGroups(clientID, lParentIDToday);
            }
         }
         finally
         {
            //clean up any changes we have made
            if (appObject != null)
            {
               // This restore runs on success and on failure, so the shared application object
               // never keeps pointing at the user loaded here.
               appObject.DataAccess.UserID = lUserIDorig;
               appObject.User = lUserOrig;
            }
         }
      }

      /// <summary>
      /// Each value is set through the object-valued no-domain members when useNoDomainInterface is
      /// true, and as serialized strings otherwise. The cast to IConfiguratorNoDomain runs in both
      /// modes. The order is: the user, then app config, then client data, then the null-key
      /// promotions, then each vendor, then preferences, then the quote, then the filter rules.
      /// </summary>
      public void SetupConfigurator(IConfigurator configurator, bool useNoDomainInterface, bool allowParts, bool allowUpdatePrefs)
      {
         IConfiguratorNoDomain lNoDomainIface = (IConfiguratorNoDomain)configurator;
         if (useNoDomainInterface)
         {
            lNoDomainIface.UserObjNoDomain = m_oUser;
         }
         else
         {
            configurator.UserObj = m_oUser.GetSerialization();
         }

         if (allowParts)
         {
            // CanAddParts is set only when parts are allowed. Otherwise the configurator keeps its
            // current value.
            configurator.CanAddParts = m_oUser.ValidateSecurity("ShowPartsInUXConfigurator");
         }

         configurator.UserXML = m_sConfiguratorSecurityXML;

         if (m_oCPAppConfig != null)
         {
            if (useNoDomainInterface)
            {
               lNoDomainIface.AppConfigNoDomain = m_oCPAppConfig;
            }
            else
            {
               configurator.AppConfig = m_oCPAppConfig.GetSerialization();
            }
         }

         if (useNoDomainInterface)
         {
            lNoDomainIface.ClientInfoNoDomain = m_oClientInfo.ClientInfo;
            lNoDomainIface.AvailablePromotionsNoDomain = m_oClientInfo.Promotions;
            lNoDomainIface.AvailableDiscountsNoDomain = m_oClientInfo.Discounts;
            lNoDomainIface.WarrantiesAvailable = m_oClientInfo.Warranties;

            // The null vendor key carries only the promotions that are not tied to a vendor.
            // Per-vendor entries follow in the loop below.
            lNoDomainIface.SetPKVendorConfiguratorDataNoDomain(null, new ConfiguratorInfoByPKVendor(null, null, null, m_oNonVendorTotalPromos));
         }
         else
         {
            configurator.ClientInfo = m_oClientInfo.ClientInfo.GetSerialization();
            configurator.AvailablePromotions = m_oClientInfo.Promotions.GetSerialization();
            configurator.AvailableDiscounts = m_oClientInfo.Discounts.GetSerialization();
            configurator.WarrantiesAvailableSerialized = m_oClientInfo.Warranties.GetSerialization();

            configurator.SetPKVendorConfiguratorData(null, new ConfiguratorInfoByPKVendor(null, null, null, m_oNonVendorTotalPromos).GetSerialization());
         }

         if (m_oInfoByVendor != null)
         {
            foreach (KeyValuePair<string, ConfiguratorInfoByPKVendor> lVendorData in m_oInfoByVendor)
            {
               if (useNoDomainInterface)
               {
                  lNoDomainIface.SetPKVendorConfiguratorDataNoDomain(lVendorData.Key, lVendorData.Value);
               }
               else
               {
                  configurator.SetPKVendorConfiguratorData(lVendorData.Key, lVendorData.Value.GetSerialization());
               }
            }
         }

         // Preference groups are sent only when updates are allowed and a group list was loaded,
         // which needs an application object in Load.
         if (allowUpdatePrefs && m_oPrefGroups != null)
         {
            if (useNoDomainInterface)
            {
               lNoDomainIface.PreferenceGroupsConfiguration = m_oPrefGroups;
            }
            else
            {
               configurator.PreferenceGroupsConfigurationXML = m_oPrefGroups.GetSerialization();
            }
         }

         // The quote clone is sent only when Load received a quote.
         if (m_oQuoteClone != null)
         {
            if (useNoDomainInterface)
            {
               lNoDomainIface.QuoteNoDomain = m_oQuoteClone;
            }
            else
            {
               configurator.QuoteSerialized = m_oQuoteClone.GetSerialization(false);
            }
         }

         if (m_oCPFRSets != null)
         {
            if (useNoDomainInterface)
            {
               lNoDomainIface.CentralizedProductFilterRulesNoDomain = m_oCPFRSets;
            }
            else
            {
               configurator.CentralizedProductFilterRules = m_oCPFRSets.GetSerialization();
            }
         }
      }
   }

   public class ConfiguratorStructPP : ConfiguratorStruct
   {
      /// <summary>
      /// Static formats shared by every instance. Changing one alters ToString for all instances.
      /// </summary>
      public static string DisplayFormatForTestVersion = "Test ({0})";
      public static string DisplayFormatForHotfixVersion = "Hotfix ({0})";

      /// <summary>
      /// For example, PKVersion -2 gives "Hotfix (-2)", -1 gives "Test (-1)", and 5 gives "5".
      /// Every value below -1 uses the hotfix text.
      /// </summary>
      public override string ToString()
      {
         if (PKVersion < -1)
         {
            return string.Format(DisplayFormatForHotfixVersion, PKVersion);
         }
         if (PKVersion < 0)
         {
            return string.Format(DisplayFormatForTestVersion, PKVersion);
         }
         return PKVersion.ToString();
      }

      /// <summary>
      /// The base FillClone copies this instance's values into a new ConfiguratorStructPP, so the
      /// clone keeps the derived ToString.
      /// </summary>
      public ConfiguratorStructPP Clone()
      {
         ConfiguratorStructPP lClone = new ConfiguratorStructPP();
         this.FillClone(lClone);
         return lClone;
      }
   }
}
