/*
 * This is the start-up entry point for the BOM generator. Main runs the shared start-up checks,
 * and only when they pass does it call RunBOMGenerator. That method builds a brand list from the
 * default brand, the active brands and the hot-fix brands, and sets a connection string on each
 * one. It then picks one brand, by dialog when there is more than one, and shows the main form
 * modally. Any exception, including the "Cancel" ones thrown for a refused test-only mode or a
 * closed dialog, goes to the start-up exception handler, and the application object is disposed on
 * every path.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.AdvancedPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BOMGenerator.Logic;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.GeneralUI;
using WeltaRia;
using WeltaRiaEditor;
using System;

namespace ZALDETIA.BOMGenerator.GUI
{
    [SupportIPCCredentialsAttribute]
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            PKToolsConfig.PKTools desiredTools = PKToolsConfig.PKTools.BOMGenerator;
            // This is declared outside the try block so that the finally block can dispose it even
            // when BeforeMainForm or the main form throws.
            clsApplicationObject applicationObject = null;
            try
            {
                PKToolsConfig toolsConfig;
                // Both out values are only used when this call returns true. If it returns false,
                // Main does nothing more beyond the disposal.
                if (PKToolsStartupHelper.BeforeMainForm(args, 
                        desiredTools, 
                        null, 
                        WeltaRiaEditor.Strings.MustRunFromClientDirectory,
                        WeltaRiaEditor.Strings.WaitForAutoloader,
                        WeltaRiaEditor.Strings.RunningTerminalServicesStartupProcessing, 
                        WeltaRiaEditor.Strings.TerminalServicesStartupFailureMessage,
                        ZALDETIA.BOMGenerator.GUI.Resources.Strings.ApplicationName,
                        out toolsConfig, 
                        out applicationObject))
                {
                    RunBOMGenerator(toolsConfig, applicationObject);
                }
            }
            catch (Exception ex)
            {
                PKToolsStartupHelper.HandleStartupException(ex, desiredTools,
                    WeltaRiaEditor.Strings.WaitForAutoloader, 
                    WeltaRiaEditor.Strings.MissingAutoloader, ZALDETIA.BOMGenerator.GUI.Resources.Strings.ApplicationName);
            }
            finally
            {
                if (applicationObject != null)
                {
                    applicationObject.Dispose();
                }
            }
        }

        private static void RunBOMGenerator(PKToolsConfig toolsConfig, clsApplicationObject cpAppObject)
        {
            AdvancedHelperClass helper = new AdvancedHelperClass(toolsConfig);
            helper.AppIcon = cpAppObject.AppConfig.ApplicationIconActual;

            // This single app object holds the brand lists and the selected brand that frmMain
            // receives.
            EditorAppObject appObject = EditorAppObject.Instance(cpAppObject.User, cpAppObject.AppConfig.ApplicationIconActual, toolsConfig);
            if (appObject.IsTestOnlyMode)
            {
                MessageBox.Show(ZALDETIA.BOMGenerator.GUI.Resources.Strings.CannotRunInTestOnlyMode,
                    ZALDETIA.BOMGenerator.GUI.Resources.Strings.ApplicationName, MessageBoxButtons.OK);
                throw new Exception("Cancel");
            }

            BrandList brandList = new BrandList();

            Brand defaultBrand = BrandsHelper.GetDefaultBrand(toolsConfig.ParadigmPlusDBName);
            // The default brand's connection string is set here, which is why the loop below skips
            // it by BrandID.
            defaultBrand.SqlConnectionString = helper.Settings.ConnectionString;
            brandList.Add(defaultBrand);

            // Brand filtering at 122 applies only when both config flags are set, and it may leave
            // the list empty. The Count check covers that case.
            brandList.AddRange(BrandsHelper.GetBrands(helper.Settings.ConnectionString, true, BrandStatus.Active, null, false, null));

            if (toolsConfig.EnableBrands && toolsConfig.EnableBrandFiltering)
            {
                brandList.FilterBrands(appObject.User.BrandIDs);
            }

            BrandList hfBrands = BrandsHelper.GetHotFixBrands(helper.Settings.ToolsConfig.BraberenConnectionString, brandList);

            // This is a separate list filled before the hot-fix brands are appended. So
            // appObject.Brands excludes them, while the list offered for selection includes them.
            BrandList brands = new BrandList();
            foreach (Brand brand in brandList)
            {
                brands.Add(brand);
            }
            appObject.Brands = brands;
            appObject.HFBrands = hfBrands;

            brandList.AddRange(hfBrands);
            
            if (brandList.Count != 0)
            {
                //  Set connection strings for brands
                foreach (Brand brand in brandList)
                {
                    if (brand.BrandID != defaultBrand.BrandID)
                    {
                        // A brand with ID 0 reuses the settings connection string directly. Every
                        // other non-default brand derives its own from that string.
                        if (brand.BrandID == 0)
                        {
                            brand.SqlConnectionString = helper.Settings.ConnectionString;
                        }
                        else
                        {
                            brand.SetSqlConnectionFromParadigmConnection(helper.Settings.ConnectionString);
                        }
                    }
                }

                Brand selectedBrand;
                // For example, the default brand plus one active brand gives a Count of 2, so the
                // dialog is shown. If only one brand remains, it is taken without asking.
                if (brandList.Count > 1)
                {
                    using (BrandSelection form = new BrandSelection(brandList))
                    {
                        form.Icon = helper.AppIcon;

                        bool result = true;
                        // The loop ends when the chosen brand passes version validation, or when
                        // it fails and the warning is soft. With a hard warning, the error is
                        // shown and the dialog reopens.
                        while(result)
                        {
                            if (form.ShowDialog() == DialogResult.OK)
                            {
                                if (PKToolsVersionValidation.Validate(form.SelectedBrand))
                                {
                                    result = false;
                                }
                                else
                                {
                                    PKToolsVersionValidation.DisplayBrandErrorMessage(form.SelectedBrand, 
                                       ZALDETIA.BOMGenerator.GUI.Resources.Strings.ApplicationName, 
                                       ZALDETIA.BOMGenerator.GUI.Resources.Strings.VersionMismatchMessageWithBothVersions,
                                       ZALDETIA.BOMGenerator.GUI.Resources.Strings.VersionMismatchMessageWithoutCatalogVersion);

                                    if (!helper.Settings.ToolsConfig.VersionValidationIsHardWarning)
                                    {
                                        result = false;
                                    }
                                }
                            }
                            else
                            {
                                // Closing the dialog without OK aborts the run. This exception
                                // reaches Main's catch block, and the main form never opens.
                                throw new Exception("Cancel");
                            }
                        }

                        selectedBrand = form.SelectedBrand;
                    }
                }
                else
                {
                    selectedBrand = brandList[0];
                }

                // Brand information is only passed to the helper and the app object for a non-null
                // brand that is not the main database.
                if ((selectedBrand != null) && !selectedBrand.IsMainDB)
                {
                    helper.SetBrandInformation(selectedBrand);
                    appObject.SetBrandInformation(selectedBrand);
                }

                using (frmMain main = new frmMain(appObject, helper))
                {
                    main.ShowDialog();
                }
            }
            else
            {
                // This is reached only when the list is empty after filtering and after the
                // hot-fix brands are added.
                MessageBox.Show(ZALDETIA.BOMGenerator.GUI.Resources.Strings.CannotRunNoBrands,
                   ZALDETIA.BOMGenerator.GUI.Resources.Strings.ApplicationName,
                   MessageBoxButtons.OK, MessageBoxIcon.None);
            }
        }
    }
}
