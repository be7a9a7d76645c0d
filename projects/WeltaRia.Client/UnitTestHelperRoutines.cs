/*
 * Helpers that build a configurator for tests. They fill a brand combo box, create a sun room or
 * window and door configurator wired with version data, paths, measurement types and user, client
 * and quote data, and resolve file paths from an override path or the application startup folder.
 * CreateConfigurator calls GetMeasurementTypes and GetPKPath, then
 * PreloadedUserClientQuote.SetupConfigurator, and only then Initialize, so every property is in
 * place before initialization. GetTestVersionStruct produces a struct with PKVersion -1, which
 * CreateConfigurator treats as a test version.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.IO;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using TormeVex.Utilities;
using ZALDETIA.IConfigurator;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;
using ZALDETIA.ProgrammingPoints;

namespace WeltaRia
{
   public static class UnitTestHelperRoutines
   {
      /// <summary>
      /// id of all window and door configurators in the system
      /// </summary>
      public static readonly Guid WindowAndDoorConfiguratorID = new Guid("201891C3-47B7-4B32-926F-68FA57E4834F");

      /// <param name="box">Brand combo box</param>
      /// <param name="paradigmPlusDBName">the database name used for the default brand</param>
      /// <param name="defaultBrandID">the brand to default the combo box to when there are more than 1 item in it</param>
      public static void LoadBrandComboBox(ComboBox box, string mainPPConnectionString, int defaultBrandID, string paradigmPlusDBName, clsUser user, bool allBrandsAllowed)
      {
         // The default brand is listed first, then the active brands. When only the user's brands
         // are allowed, the list is filtered by them before it fills the box.
         BrandList lList = new BrandList();

         lList.Add(BrandsHelper.GetDefaultBrand(paradigmPlusDBName));

         lList.AddRange(BrandsHelper.GetBrands(mainPPConnectionString, true, BrandStatus.Active, null, true, null));

         if (!allBrandsAllowed)
         {
            lList.FilterBrands(user.BrandIDs);
         }

         foreach (Brand lBrand in lList)
         {
            // Each brand gets its SQL connection from the main connection string before it is
            // added.
            lBrand.SetSqlConnectionFromParadigmConnection(mainPPConnectionString);
            box.Items.Add(lBrand);

            if (lBrand.BrandID == defaultBrandID)
            {
               // Selects the item just added. If several brands match defaultBrandID, the last
               // match stays selected.
               box.SelectedIndex = box.Items.Count - 1;
            }
         }

         if (box.SelectedIndex < 0)
         {
            // With no match, the first item becomes the selection.
            box.SelectedIndex = 0;
         }

         // The box is enabled only when there is a real choice, that is, more than one item.
         box.Enabled = box.Items.Count > 1;
      }

      public static IConfigurator CreateConfigurator(ConfiguratorDataAccessModes dataAccessMode, PKToolsConfig toolsConfig, clsApplicationObject appObject, ConfiguratorStruct CS, int brandID, PreloadedUserClientQuote ucq, bool creatingPKCache, Form parentForm, CompiledPKDLLTypes dllType, string token, PKDataCache pkDataCache, bool useNoDomainInterface, bool allowParts, bool allowPrefs, bool allowUpdatePrefs, DateTime effectiveDate, DateTime markupDate, PKDataMethods pkDataMethod, List<int> BrandsAllowed, bool allowChangeBrandsOnEdit, ProgrammingPoints.AProgrammingPoints programmingPoints, bool UseRaptorDBForTestPK, TormeVex.WebConfiguratorContext configuratorContext)
      {
         IConfigurator lConfigurator;

         // Only the SunRoom class gets a SunRoomConfigurator. Every other class gets a
         // WindowAndDoorConfigurator.
         if (CS.ClassToLoad == ConfiguratorClasses.SunRoom)
         {
            lConfigurator = new SunRoomConfigurator();
         }
         else
         {
            lConfigurator = new WindowAndDoorConfigurator();
         }

         lConfigurator.UseRaptorDBForTestPK = UseRaptorDBForTestPK;
         lConfigurator.DebugMode = true;
         lConfigurator.DataAccessMode = dataAccessMode;
         if (parentForm != null)
         {
            if (parentForm.InvokeRequired)
            {
               // The form's Handle and Icon are read on its UI thread when called from another
               // thread. Invoke blocks until they are set.
               parentForm.Invoke(new MethodInvoker(delegate 
               {
                  lConfigurator.ParentWindowHandle = parentForm.Handle;
                  lConfigurator.AppIcon = parentForm.Icon;
               }));
            }
            else
            {
               lConfigurator.ParentWindowHandle = parentForm.Handle;
               lConfigurator.AppIcon = parentForm.Icon;
            }
         }
         lConfigurator.CurrentVersion = CS.Version;
         lConfigurator.CurrentVersionNumber = CS.VersionNumber;
         lConfigurator.PKVersionNumber = CS.PKVersion;
         lConfigurator.ConfiguratorID = CS.ConfiguratorID;
         lConfigurator.PKVersionXML = CS.PKVersionXML;
         lConfigurator.BrandsAllowed = BrandsAllowed;

         if (CS.BrandPKVersionInformation != null)
         {
            foreach (KeyValuePair<int, int> brandPKVersionPair in CS.BrandPKVersionInformation)
            {
               lConfigurator.AddBrandPKVersion(brandPKVersionPair.Key, brandPKVersionPair.Value);
            }
         }

         // A negative PKVersion, shown as Test or Hotfix by ConfiguratorStructPP, takes the
         // caller's DLL type. Other versions take the type stored in the struct.
         if (CS.PKVersion < 0)
         {
            lConfigurator.CompiledPKDLLType = (int)dllType;
         }
         else
         {
            lConfigurator.CompiledPKDLLType = CS.CompiledPKDLLType;
         }

         // A null token leaves the configurator's existing Token unchanged.
         if (token != null)
         {
            lConfigurator.Token = token;
         }

         ((IConfiguratorNoDomain)lConfigurator).RunningCacheGeneration = creatingPKCache;
         ((IConfiguratorNoDomain)lConfigurator).PKDataCache = pkDataCache;
         ((IConfiguratorNoDomain)lConfigurator).ApplicationObject = appObject;
         ((IConfiguratorNoDomain)lConfigurator).ProgrammingPoints = programmingPoints;
         //populate the parameters
         if (appObject != null)
         {
            ((IConfiguratorNoDomain)lConfigurator).AppConfigNoDomain = appObject.AppConfig;
         }

         int lManMeasurementType;
         int lUserMeasurementType;

         // The tools config overrides app config for the backend type. The display type follows
         // the backend type unless it is set on its own.
         GetMeasurementTypes(toolsConfig, appObject, out lManMeasurementType, out lUserMeasurementType);

         lConfigurator.ManufacturerMeasurementType = lManMeasurementType;
         lConfigurator.UserMeasurementType = lUserMeasurementType;

         lConfigurator.PrivatePath = CS.WorkingPath;

         // An empty working path falls back to the default PK folder. The same result is used as
         // both OperatingPath and PKPath.
         string lOperatingPath = UnitTestHelperRoutines.GetPKPath(toolsConfig, CS.WorkingPath);
         lConfigurator.OperatingPath = lOperatingPath;
         lConfigurator.PKPath = lOperatingPath;

         // User, client, quote and vendor data are applied here, after the version and path
         // settings and before Initialize.
         ucq.SetupConfigurator(lConfigurator, useNoDomainInterface, allowParts, allowUpdatePrefs);

         lConfigurator.SpecialOrderUnit = false;
         lConfigurator.LocalDataAccessType = LocalDataAccessTypes.OLEDB;
         ((WindowAndDoorConfigurator)lConfigurator).PKDataMethod = pkDataMethod;
         // DateTime.MinValue means no date was given, so the configurator keeps its own effective
         // date. The markup date below works the same way.
         if (effectiveDate != DateTime.MinValue)
         {
            lConfigurator.EffectiveDate = effectiveDate;
         }

         if (markupDate != DateTime.MinValue)
         {
            lConfigurator.MarkupDate = markupDate;
         }

         lConfigurator.KeepOverRidePricing = toolsConfig.EnablePOTab;

         lConfigurator.CurrentBrandID = brandID;
         lConfigurator.AllowChangeBrandOnEdit = allowChangeBrandsOnEdit;
         lConfigurator.WebContext = configuratorContext;

         if (useNoDomainInterface)
         {
            InitializeNoDomainParams lInitParams = new InitializeNoDomainParams();
            // Preferences are passed only when allowPrefs is true. The serialized path below
            // passes null when they are disallowed or absent.
            lInitParams.PreferencesList = allowPrefs ? ucq.QuotePreferences : null;
            ((IConfiguratorNoDomain)lConfigurator).InitializeNoDomain(lInitParams);
         }
         else
         {
            string lQuotePreferences = allowPrefs && ucq.QuotePreferences != null ? ucq.QuotePreferences.GetSerialization() : null;
            lConfigurator.Initialize(lQuotePreferences);
         }

         return lConfigurator;
      }

      internal static string GetPathToUserXML(PKToolsConfig toolsConfig)
      {
         // A non-empty override path wins over the folder the application started from.
         if (!String.IsNullOrEmpty(toolsConfig.OverrideBrabeRenPath))
         {
            return toolsConfig.OverrideBrabeRenPath;
         }
         else
         {
            return Application.StartupPath;
         }
      }

      public static string GetPKPath(PKToolsConfig toolsConfig, string workingPath)
      {
         // With no working path and no override, the result is the startup path combined with
         // Configurators\PP\PP1, the same folder GetTestVersionStruct uses.
         if (String.IsNullOrEmpty(workingPath))
         {
            workingPath = "Configurators\\PP\\PP1";
         }
         if (!String.IsNullOrEmpty(toolsConfig.OverrideBrabeRenPath))
         {
            return System.IO.Path.Combine(toolsConfig.OverrideBrabeRenPath, workingPath);
         }
         else
         {
            return System.IO.Path.Combine(Application.StartupPath, workingPath);
         }
      }

      public static void GetMeasurementTypes(PKToolsConfig toolsConfig, clsApplicationObject appObject, out int backendType, out int displayType)
      {
         // Inch is the default backend type. The tools config flag has priority over app config.
         // For example, with no flags set and no application object, both outputs are Inch.
         backendType = (int)ConfiguratorConstants.RoutineConstants.MeasurementType.Inch;
         if (toolsConfig.BackendMeasurementTypeSet)
         {
            backendType = (int)toolsConfig.BackendMeasurementType;
         }
         else if (appObject != null)
         {
            backendType = (int)appObject.AppConfig.BackendType;
         }

         displayType = backendType;
         if (toolsConfig.DisplayMeasurementTypeSet)
         {
            displayType = (int)toolsConfig.DisplayMeasurementType;
         }
      }

      /// <summary>
      /// return a configurator structure that can used for testing purposes
      /// </summary>
      /// <returns></returns>
      public static ConfiguratorStructPP GetTestVersionStruct()
      {
         // PKVersion -1 makes ToString show "Test (-1)" and makes CreateConfigurator use the
         // caller's DLL type. Version is a fresh GUID on each call.
         ConfiguratorStructPP lVS = new ConfiguratorStructPP();
         lVS.ConfiguratorID = WindowAndDoorConfiguratorID;
         lVS.ConfiguratorName = "WindowAndDoor";
         lVS.PKVersion = -1;
         lVS.VersionNumber = 1;
         lVS.Version = Guid.NewGuid();
         lVS.WorkingPath = "Configurators\\PP\\PP1";
         lVS.PKType = 0;
         lVS.PKVersionXML = "";
         return lVS;
      }
   }
}
