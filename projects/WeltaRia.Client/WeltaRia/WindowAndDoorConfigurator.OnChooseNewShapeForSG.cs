/*
 * Holds one part of the window-and-door configurator, and most of its methods read the shared
 * fields oDA, m_lBrands and m_dctDataAccess. One flow lets the user pick a product and then a
 * shape, or falls back to a preset unit when the first dialog is dismissed, returning the results
 * through ref parameters. GeneratePKCache builds a cache over a brand list, has each brand's data
 * access fill it, then finishes and optionally logs it. Other methods show a multilevel BOM and
 * build assessment or touch-quote grid configurations. The rest return brand lists or run
 * parameterised SQL lookups against a brand's own connection string, returning an empty list or
 * null when the brand is unknown.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Documents;
using System.Windows.Forms;
using System.IO;
using System.Data.SqlClient;
using System.Diagnostics;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CentralFileCalls;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.NameValue;
using TormeVex.RenderControl;
using TormeVex.ServiceReference;
using ZALDETIA.FileProps;
using ZALDETIA.ManufacturerClassFactory;
using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.Configuration;
using WeltaRia.Configurator;
using WeltaRia.CommonQAManagement;
using WeltaRia.Data;
using WeltaRia.DataFCL;
using WeltaRia.ZALRAZO;
using WeltaRia.DecGraphic;
using WeltaRia.Library;
using WeltaRia.Services;
using WeltaRia.UI;
using WeltaRia.Utilities;
using WeltaRiaInterface;
using WeltaRia.Quotes;
using WeltaRia.Interface;
using ZALDETIA.User;
using ZALDETIA.ZALDETIAException;
using ZALDETIA.TraceTool;
using ZALDETIA.RoomConfigurator;
using ZALDETIA.ErrorHandler;
using WeltaRia.PkAccessToQInterface;
using ZALDETIA.IDesignProductsServicesAppLogic;
using ZALDETIA.ServiceCommon.DataMapping.Quoting;
using ZALDETIA.TouchQuote;
using WeltaRia.MrFlexDataAccess;
using TormeVex.Measurement;
using ZALDETIA.ApplicationConfiguration;
using WeltaRia.PartConfigurator.DataMapping;
using ZALDETIA.WebServicesCommon;

namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator , IConfiguratorNoDomain
    {
        /// <summary>
        /// Builds a fresh window group stamped with lineItemMasterID and shows the product
        /// selection dialog. On acceptance it applies preferences, refreshes legacy structures and
        /// opens the shape dialog. Primes changes only on OK, and UnitType is copied whatever that
        /// dialog returns. On cancel it loads the preset unit set instead. WindowID is assigned
        /// only in the cancel branch, so after acceptance the caller's value stays as it was.
        /// </summary>
        private void OnChooseNewShapeForSG(ref System.Collections.ArrayList Primes, ref System.Guid WindowID, ref WindowTypes WindowType, ref SGUnitTypeOption UnitType, Guid lineItemMasterID)
        {
            int iUpdated = 0;
            AWindowset wTemp;
            AWindowGroup windowGroup;
            
            DEC.SGConfigureShape frm;
            
            // The wait cursor covers the group and form construction and is reset just before the
            // modal dialog, so the user sees a normal cursor while choosing.
            Cursor.Current = Cursors.WaitCursor;
            windowGroup = (AWindowGroup)oDA.GetWindowGroupStandardObject();
            windowGroup.LineItemMasterID = lineItemMasterID;

            //since we go into SG selection from primes mode we should clear out window sets, if any
            windowGroup.WindowSets.Clear();
            // Dropping the mulled group list together with the window sets leaves the group with
            // no leftover layout from primes mode before the selection dialog fills it.
            windowGroup.mullWindowGroups = null;
            WeltaRia.UI.ProductSelectionForm frmProductSelectionForm = new WeltaRia.UI.ProductSelectionForm(windowGroup, false, false, 0, new NumericDisplayParameters(ManufacturerMeasurementTypes.EnglishFraction, ManufacturerMeasurementTypes.EnglishFraction, CommonLibrary.UserPreferences.GetTolerance(MeasurementTypesFractionTolerance.EighthInch)), m_ConfigAppObject, false, iconAppIcon, ParentWindowHandle);
            Cursor.Current = Cursors.Default;
            bool? shouldModify;
						// ShowDialog returns a nullable bool here, and only an explicit true
						// counts as acceptance; false and null both lead to the preset unit branch
						// below.
						shouldModify = frmProductSelectionForm.ShowDialog();
						if (shouldModify.HasValue && shouldModify.Value)
            {
                Cursor.Current = Cursors.WaitCursor;
                // Preferences are applied and the legacy structures updated before the shape
                // dialog is built, because that dialog receives this same group by ref and works
                // from its current state.
                oDA.ApplyPreferences(windowGroup, ref iUpdated);
                Interrogator2Q.UpdateLegacyCommonStructures(windowGroup);
                frm = new DEC.SGConfigureShape(ref windowGroup, oDA, oDA.ParadigmPlusAppConfig);

                if (windowGroup.LibraryObject != null)
                {
                    // Unit types are offered only when the group has a library object; otherwise
                    // the dialog keeps its own default for AvailableUnitTypes.
                    frm.AvailableUnitTypes = windowGroup.LibraryObject.GetStainedGlassUnitTypes(windowGroup);
                }

                Cursor.Current = Cursors.Default;
                frm.ShowDialog();

                if (frm.DialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    // On any result other than OK the caller's Primes list is left untouched.
                    Primes = frm.alPrimeContainers;
                }

                // Both counts are checked so an empty group, or a first set with no windows,
                // leaves WindowType unchanged rather than indexing past the end.
                if (windowGroup.WindowSets.Count > 0 && windowGroup.WindowSets[0].Windows.Count > 0)
                {
                    WindowType = windowGroup.WindowSets[0].Windows[0].WindowType;
                }

                // This runs regardless of the dialog result, so a cancelled shape dialog still
                // hands back whatever unit type it currently holds.
                UnitType = frm.SelectedUnitType;
            }
            else
            {
                // Runs when product selection was not accepted: the window set named by the
                // RunStainedGlassOnlyUnit setting is loaded as a preset unit.
                wTemp = (AWindowset)oDA.GetWindowSet(oDA.ParadigmPlusAppConfig.RunStainedGlassOnlyUnit);
                foreach (Question tempQuestion in wTemp.LayoutQuestions)
                {
                    // Only single-answer layout questions are pre-answered; other question types
                    // keep their loaded state.
                    if (tempQuestion.LayoutQuestionType == LayoutQuestionTypes.SingleAnswer)
                    {
                        foreach (Answer tempAnswer in tempQuestion.Answers)
                        {
                            // The first answer whose FloatValue is exactly 1 wins and the loop
                            // stops. For answers valued 0, 1, 1 the second is chosen. A question
                            // with no such answer is left unanswered.
                            if (tempAnswer.FloatValue == 1)
                            {
                                tempQuestion.SetCurrentAnswerAndAnsweredBy(tempAnswer, AnsweredBy.UserInterface);
                                break;
                            }
                        }
                    }
                }
                // The order matters: answers are set first, then the set joins the group, then
                // layout changes are applied, and only then are the windows filled from that
                // layout.
                windowGroup.WindowSets.Add(wTemp);
                wTemp.ApplyLayoutChangesWrap();
                wTemp.FillWindowsWrap();

                // If filling produced no windows, WindowID and WindowType keep the values the
                // caller passed in.
                if (wTemp.Windows.Count > 0)
                {
                    WindowID = wTemp.Windows[0].ID;
                    WindowType = wTemp.Windows[0].WindowType;
                }
            }
        }

        #region PKDataCache

        /// <summary>
        /// Null exclusions fall back to the configured list, which is also what gets stored on the
        /// cache. Timing runs only when cache logging is enabled. A saved MRU file is read only
        /// when allowLimitedCache is true. The brand list is narrowed when some brands are not top
        /// level. The class factory then creates the cache, each data access fills it, and MRU
        /// records are purged and renumbered before per-class state is cleared.
        /// </summary>
        private PKDataCache GeneratePKCache(List<PKDLLTypes> PKCacheExclusions, String pkCacheMRUInformationFilePath, bool allowLimitedCache)
        {
            if (PKCacheExclusions == null)
            {
                PKCacheExclusions = oDA.ParadigmPlusAppConfig.PKCacheExclusion;
            }

            ParadigmPerformance pp = null;
            // pp stays null when logging is Disabled; the check near the end relies on that to
            // skip the timing log.
            if (oDA.ParadigmPlusAppConfig.LogPKCacheUsage != LogPKCacheUsageLevel.Disabled)
            {
                pp = new ParadigmPerformance();
                pp.Start();
            }

            PKCacheMRUInformation pkCacheMRUInfo = null;
            if (allowLimitedCache)
            {
                // Without a path, or when the file is absent, null MRU information goes to the
                // factory even though allowLimitedCache is true.
                if ((pkCacheMRUInformationFilePath != null) && File.Exists(pkCacheMRUInformationFilePath))
                {
                    pkCacheMRUInfo = new PKCacheMRUInformation();
                    pkCacheMRUInfo.LoadBinarySerializationFromFile(pkCacheMRUInformationFilePath, PKCacheExclusions);
                }
            }

            // A negative version number reloads the DLL list from the serialization that
            // LoadTestHarnessPKDLLInfo produces for the current PK path, before any cache
            // generation uses the list.
            if ((pkversionnum < 0) && (m_alPKDLLList != null))
            {
                string PKDLLListSerialization = LoadTestHarnessPKDLLInfo.GetCurrentPKDLLList(oDA.PKPath, pkversionnum);
                m_alPKDLLList.LoadSerialization(PKDLLListSerialization, true);
            }
            // Find returns null only when no brand is non-top-level, so an empty brand list also
            // counts as all top level and is used as is.
            bool allBrandsAreTopLevel = m_lBrands.Find(oItem => !oItem.IsTopLevel) == null;
            BrandList brandList; 
            if (allBrandsAreTopLevel)
            {
                brandList = m_lBrands;
            }
            else 
            {
                // Only the brands whose data access DLLs have been instantiated are stored in the MultiBrandDataAccess
                // and therefore get one level of PK Cache Files.
                List<int> brandIDsToInclude = new List<int>();
                // IDs may repeat when several brands reference the same one; the Contains test
                // below makes repeats harmless.
                foreach (IAppDataAccess dataAccessForBrand in m_dctDataAccess.All.Values)
                {
                    // add the current brand ID
                    brandIDsToInclude.Add(dataAccessForBrand.CurrentBrandID);
                    // also add the referenced brands
                    brandIDsToInclude.AddRange(dataAccessForBrand.GetReferencedBrandIDs());
                }
                brandList = new BrandList(m_lBrands.Count);
                // The result keeps m_lBrands order. For example, brands 1 (loaded), 2 and 3, where
                // brand 1's data access references 3, give a list of 1 and 3.
                foreach (Brand brand in m_lBrands)
                {
                    if (brandIDsToInclude.Contains(brand.BrandID ))
                    {
                        brandList.Add(brand);
                    }
                }
            }

            PKDataCache PKCache = (PKDataCache)moClassFactory.GeneratePKCache(PKCacheExclusions, brandList, m_oAppConfigCP, pkCacheMRUInfo, allowLimitedCache);

            // Save the class exclusions
            PKCache.PKCacheUsedExclusions = PKCacheExclusions;

            // The loop variable oDA hides the oDA field inside this loop, so each call goes to
            // that brand's data access. The same readBrands list is handed to every call, so
            // entries one call adds are visible to the next.
            if ((m_alPKDLLList != null) && (m_alPKDLLList.Count > 0))
            {
                List<int> readBrands = new List<int>(brandList.Count);
                foreach (IAppDataAccess oDA in m_dctDataAccess.All.Values)
                {
                    oDA.GeneratePKCache(PKCache, PKCacheExclusions, m_alPKDLLList, readBrands);
                }
            }

            // Purging, renumbering and clearing run in this order after all brands have filled the
            // cache and before it is returned.
            PKCache.PurgeUnUsedMRURecords();
            PKCache.CalculateMRUNumbers();

            PKCache.ClearClassVariables();

            // This is a bit test, so any logging level that includes the IndividualClasses flag
            // writes the per-brand counts; other enabled levels produce only the timing line.
            if (((oDA.ParadigmPlusAppConfig.LogPKCacheUsage & LogPKCacheUsageLevel.IndividualClasses) == LogPKCacheUsageLevel.IndividualClasses))
            {
                LogPKCacheCounts(PKCache);
            }

            if (pp != null)
            {
                pp.Stop();
                LogPKCacheFinished(pp.Time);
            }

            return PKCache;
        }

        /// <summary>
        /// Sends the elapsed time reported by ParadigmPerformance to the debug trace as a string.
        /// </summary>
        private void LogPKCacheFinished(double time)
        {
            TraceTool.TTrace.Debug.Send("PK Cache has finished loading", time.ToString());
        }

        /// <summary>
        /// Writes one trace line per brand and DLL type. Brand 0 is labelled MainPK, an ID missing
        /// from m_lBrands is labelled "Brand" plus the ID, and any other brand uses its
        /// BackendName.
        /// </summary>
        private void LogPKCacheCounts(PKDataCache cache)
        {
            foreach (int brandID in cache.BrandCache.Keys)
            {
                PKCachedData brandCache = cache.BrandCache[brandID];
                Brand brand = m_lBrands.Find(brandID);
                string brandName;
                if (brandID == 0)
                {
                    brandName = "MainPK";
                }
                else if (brand == null)
                {
                    brandName = "Brand" + brandID;
                }
                else
                {
                    brandName = brand.BackendName;
                }
                // For a brand whose BackendName is X and a count of 12, the logged text is "X;
                // Count=12".
                string logText = brandName + "; Count=";
                foreach (PKDLLTypes dllType in Enum.GetValues(typeof(PKDLLTypes)))
                {
                    bool shouldProceed = true;
                    bool shouldPrintAssemblies = false;
                    // Text and VSA are skipped entirely. Class_Math, Constant, Part, Interface and
                    // CombineText get a PKCachedClasses line in addition to the PKCachedAssemblies
                    // line, and every other type gets only the assemblies line.
                    switch (dllType)
                    {
                        case PKDLLTypes.Text:
                        case PKDLLTypes.VSA:
                            shouldProceed = false;
                            break;
                        case PKDLLTypes.Class_Math:
                        case PKDLLTypes.Constant:
                        case PKDLLTypes.Part:
                        case PKDLLTypes.Interface:
                        case PKDLLTypes.CombineText:
                            shouldPrintAssemblies = true;
                            break;
                    }
                    if (shouldProceed)
                    {
                        int assemblyCount = brandCache.GetAssemblyCacheCount(dllType);
                        TraceTool.TTrace.Debug.Send("PKCachedAssemblies: " + dllType.ToString(), logText + assemblyCount.ToString());
                    }
                    if (shouldPrintAssemblies)
                    {
                        int classCount = brandCache.GetAssemblyCacheCount(dllType);
                        TraceTool.TTrace.Debug.Send("PKCachedClasses: " + dllType.ToString(), logText + classCount.ToString());
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Builds one wrapper per mulled window group, in list order, then shows them all in a
        /// single modal viewer.
        /// </summary>
        private void ViewBomMultiNew()
        {
            // this function is used to view the bom for the multilevel order structure.
            MullWindowGroupList windowGroups = windowgroup.GetMullWindowGroups(false);
            Cursor.Current = Cursors.WaitCursor;
            List<MultilevelBomWrapper> multilevelBomWrappers = new List<MultilevelBomWrapper>();
            foreach (AMullWindowGroup group in windowGroups)
            {
                MultilevelBomWrapper multilevelBomWrapper = new MultilevelBomWrapper();
                multilevelBomWrapper.CommonAssemblies = new MultilevelBomList();
                multilevelBomWrapper.WindowAssemblies = new List<MultilevelBomList>();
                // The BOM must be generated before the common DLL's multilevel BOM and each
                // window's BOM are read just below.
                group.GenerateBOM();
                foreach (var multilevelAssembly in group.CommonDLL.MultiLevelBOM)
                {
                    multilevelBomWrapper.CommonAssemblies.Add(multilevelAssembly);
                }
                foreach (AWindow window in group.Windows)
                {
                    multilevelBomWrapper.WindowAssemblies.Add(window.MultiLevelBOM);
                }
                multilevelBomWrappers.Add(multilevelBomWrapper);
            }
            // InternalUser is taken from the current user's Manufacturer value.
            MultilevelBomViewer frmBOMView = new MultilevelBomViewer(
				new MultiLevelBomViewerParameters()
			{ 
				Wrappers = multilevelBomWrappers, 
				InternalUser=m_ConfigAppObject.User.Manufacturer
			});
            Cursor.Current = Cursors.Default;
            frmBOMView.ShowDialog();
        }

        /// <summary>
        /// Resolves the token through the data access passed in, not through the oDA field.
        /// </summary>
        private int TranslateToken(string Token, IDataAccess oDA)
        {
            return oDA.GetTokenNodeID(Token);
        }

        /// <summary>
        /// Always throws, so callers must use the list-based overload instead.
        /// </summary>
        public string GetAssessmentGridConfigurationSerialized(int[] brands)
        {
            throw new NotImplementedException("Touchquote does not support app domains");
        }

        /// <summary>
        /// Uses nomenclature mode only when a nomenclature brand exists and the request is exactly
        /// that one brand ID; each product then gets a constructed unit before its grid
        /// configuration is built. Otherwise each requested brand found in m_dctDataAccess.All
        /// contributes its touch-quote products, and unknown IDs are skipped. The result is null
        /// when no brand yields a product.
        /// </summary>
        public List<AssessmentTQGridConfiguration> GetAssessmentGridConfiguration(List<int> brands)
        {
            List<AssessmentTQGridConfiguration> query = null;
            if (m_dctDataAccess.NomenclatureBrand != null && brands.Count == 1 && brands[0] == m_dctDataAccess.NomenclatureBrand.CurrentBrandID)
            {
                query = new List<AssessmentTQGridConfiguration>() { new AssessmentTQGridConfiguration(m_dctDataAccess.NomenclatureBrand.CurrentBrandID) };

                foreach (AssessmentTQProduct product in m_dctDataAccess.NomenclatureBrand.GetAssessmentNomenclatureProducts())
                {
                    AWindowGroup group;
                    AWindowset wSet;
                    // Builds the window group and window set for the product's nomenclature ID,
                    // which the grid configuration step needs as input.
                    ConstructAssessmentUnit(product.NomenclatureID, m_dctDataAccess.NomenclatureBrand.CurrentBrandID, out group, out wSet);
                    BusinessLogicQandA.GenerateAssessmentGridProductConfiguration(product,
                        group, wSet, m_oUser, NumericDisplayParameters);
                    query[0].Products.Add(product);
                }
            }
            else
            {
                foreach (int brandID in brands)
                {
                    if (m_dctDataAccess.All.ContainsKey(brandID))
                    {
                        AssessmentTQGridConfiguration conf = null;
                        foreach (AssessmentTQProduct product in m_dctDataAccess.All[brandID].GetTouchQuoteProducts())
                        {
                            AvailableStepSetInformation ti =
                                m_dctDataAccess.All[brandID].GetStepSetInformation(product.StepSetID);

                            BusinessLogicQandA.GenerateTouchQuoteGridProductConfiguration(product, ti, m_oUser,
                                NumericDisplayParameters, m_dctDataAccess.All[brandID].ParadigmPlusAppConfig);

                            // The list and the per-brand entry are created lazily, so brands with
                            // no products add no entry. A brand ID repeated in the input adds a
                            // second entry.
                            if (query == null)
                            {
                                query = new List<AssessmentTQGridConfiguration>();
                            }

                            if (conf == null)
                            {
                                conf = new AssessmentTQGridConfiguration(brandID);
                                query.Add(conf);
                            }

                            conf.Products.Add(product);
                        }
                    }
                
                }
            }
            return query;
        }

        /// <summary>
        /// Null or empty input returns the serialization of a new empty list. Otherwise the decoded
        /// list gains the top-level brands before being serialised again.
        /// </summary>
        public string GetBrandsSerialized(string sBrandListSerialized, bool AllowPKModifications)
        {
            BrandList lBrands = new BrandList();
            if (!String.IsNullOrEmpty(sBrandListSerialized))
            {
                lBrands.LoadSerialization(sBrandListSerialized);
                lBrands = GetBrands(lBrands, AllowPKModifications);    
            }
            return lBrands.GetSerialization();
        }

        /// <summary>
        /// Appends clones of the top-level brands to the passed list and keeps its existing
        /// entries. When m_lBrands is null the input comes back unchanged. With
        /// AllowPKModifications the library may return a different list object.
        /// </summary>
        public BrandList GetBrands(BrandList lBrands, bool AllowPKModifications)
        {
            if (m_lBrands != null)
            {
                foreach (Brand tempBrand in m_lBrands)
                {
                    if (tempBrand.IsTopLevel)
                    {
                        lBrands.Add(tempBrand.Clone());
                    }
                }
                if (AllowPKModifications)
                {
                    lBrands = ((AVSALibrary)oDA.GetLibrary()).ModifyBrandList(lBrands);
                }
            }
            return lBrands;
        }

        #region Measument-Attribute
        /// <summary>
        /// Returns the group ID of the first row found, or null when the brand is unknown or the
        /// question has no group. The connection comes from the brand's own connection string.
        /// </summary>
        public Guid? GetQuestionGroupForWindowQuestion(Guid QuestionID, int BrandID)
        {
            Guid? guidRetVal = null;
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT QG.GroupID " +
                        "FROM dbo.QuestionGroups QG WITH (NOLOCK) " +
                        "INNER JOIN dbo.Questions Q WITH (NOLOCK) ON Q.GroupID = QG.GroupID " +
                        "WHERE Q.QuestionID = @QID";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        cmd.Parameters.AddWithValue("@QID", QuestionID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            if (rdr.Read())
                            {
                                guidRetVal = (Guid)rdr["GroupID"];
                            }
                        }
                    }
                }
            }

            return guidRetVal;
        }
        /// <summary>
        /// Lists every question group, ordered by GroupName. When the backend name differs the text
        /// becomes, for example, "Glass (GLS)"; when both names match it is just "Glass". That text
        /// is used for both name and value.
        /// </summary>
        public NameGuidValueList GetWindowQuestionGroupsForBrand(int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT GroupID, GroupName, BackendName " +
                        "FROM dbo.QuestionGroups WITH (NOLOCK) ORDER BY GroupName";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                Guid objID = (Guid)rdr["GroupID"];
                                string sValue = rdr["GroupName"].ToString();
                                string sBackEnd = rdr["BackendName"].ToString();
                                if (sValue != sBackEnd) { sValue += " (" + sBackEnd + ")"; }

                                list.Add(new NameGuidValue(objID, sValue, sValue));
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Returns the questions of one group, ordered by display name, labelled the same way as
        /// the groups.
        /// </summary>
        public NameGuidValueList GetWindowQuestionsForBrand(Guid GroupID, int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT DisplayName, BackendName, QuestionID " +
                        "FROM Questions WITH (NOLOCK) WHERE GroupID = @GID ORDER BY DisplayName";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        cmd.Parameters.AddWithValue("@GID", GroupID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                Guid objID = (Guid)rdr["QuestionID"];
                                string sValue = rdr["DisplayName"].ToString();
                                string sBackEnd = rdr["BackendName"].ToString();
                                if (sValue != sBackEnd) { sValue += " (" + sBackEnd + ")"; }

                                list.Add(new NameGuidValue(objID, sValue, sValue));
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Reaches answers through the question-to-answer link table. DISTINCT removes repeats when
        /// a link table row duplicates an answer, and rows are ordered by display name.
        /// </summary>
        public NameGuidValueList GetWindowAnswersForBrand(Guid QuestionID, int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT DISTINCT A.DisplayName, A.BackendName, A.AnswerID, A.AnswerOrder FROM Answers A WITH (NOLOCK) " +
                        "INNER JOIN WindowQuestionsToAnswers J WITH (NOLOCK) ON J.AnswerID = A.AnswerID " +
                        "INNER JOIN Questions Q WITH (NOLOCK) ON Q.QuestionID = J.QuestionID " +
                        "WHERE Q.QuestionID = @QID ORDER BY A.DisplayName";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        cmd.Parameters.AddWithValue("@QID", QuestionID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                Guid objID = (Guid)rdr["AnswerID"];
                                string sValue = rdr["DisplayName"].ToString();
                                string sBackEnd = rdr["BackendName"].ToString();
                                if (sValue != sBackEnd) { sValue += " (" + sBackEnd + ")"; }

                                list.Add(new NameGuidValue(objID, sValue, sValue));
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Pairs each window set with its series template, where the template Type is 1 and the
        /// window set's ObjectTypeID is 0 or null. Null columns fall back to 0, false or an empty
        /// string.
        /// </summary>
        public SeriesWindowSetInfoList GetSeriesForBrand(int BrandID)
        {
            string sConn = string.Empty;
            SeriesWindowSetInfoList list = new SeriesWindowSetInfoList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        @"SELECT T.Displayname, T.ID, T.Active, WS.WindowSetID, WS.Name, T.BackEndName
                                        FROM Windowsets WS  WITH (NOLOCK) INNER JOIN Templates T 
                                        ON WS.SeriesID=T.ID 
                                        WHERE (WS.ObjectTypeID=0 or WS.ObjectTypeID is null) and T.Type=1";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                // Numbers and flags are parsed from their string form, so a bit
                                // column read as "True" or "False" gives the matching bool.
                                list.Add(new SeriesWindowSetInfo
                                {
                                    iSeriesID = (rdr["ID"] != DBNull.Value) ? int.Parse(rdr["ID"].ToString()) : 0,
                                    bActiveSeries = (rdr["Active"] != DBNull.Value) ? bool.Parse(rdr["Active"].ToString()) : false,
                                    sSeriesDisplayName = (rdr["DisplayName"] != DBNull.Value) ? rdr["DisplayName"].ToString() : string.Empty,
                                    sSeriesBackEndName = (rdr["BackEndName"] != DBNull.Value) ? rdr["BackEndName"].ToString() : string.Empty,
                                    iWindowSetID = (rdr["WindowSetID"] != DBNull.Value) ? int.Parse(rdr["WindowSetID"].ToString()) : 0,
                                    sWindowSetName = (rdr["Name"] != DBNull.Value) ? rdr["Name"].ToString() : string.Empty
                                });
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// There is no ORDER BY, so groups come back in whatever order the server returns them.
        /// </summary>
        public NameGuidValueList GetWrappingQuestionGroupsForBrand(int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT GroupID, GroupName, BackendName " +
                        "FROM dbo.WrappingQuestionGroups WITH (NOLOCK)";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                Guid objID = (Guid)rdr["GroupID"];
                                string sValue = rdr["GroupName"].ToString();
                                string sBackEnd = rdr["BackendName"].ToString();
                                if (sValue != sBackEnd) { sValue += " (" + sBackEnd + ")"; }

                                list.Add(new NameGuidValue(objID, sValue, sValue));
                            }
                        }
                    }
                }
            }
            return list;
        }
        /// <summary>
        /// The brand must also be present in m_dctDataAccess.All. An empty RetailProductCategory
        /// setting becomes -1, and a non-numeric value makes Convert.ToInt32 throw FormatException.
        /// </summary>
        public InTreeList GetProductCategoriesForBrand(int brandID)
        {
            InTreeList list = new InTreeList();
            Brand oBrand = m_lBrands.Find(brandID);
            if (oBrand != null)
            {
                string retailPCStore = m_dctDataAccess.All[brandID].LoadConfiguratorSettingsValue("RetailProductCategory");
                int retailStoreID = string.IsNullOrEmpty(retailPCStore) ? -1 : Convert.ToInt32(retailPCStore);
                list = m_dctDataAccess.All[brandID].GetProductCategories(retailStoreID);
            }
            return list;
        }

        /// <summary>
        /// Wraps each series family template as a tree node carrying its ID and display name,
        /// marked with the SeriesFamily tree type.
        /// </summary>
        public InTreeList GetSeriesFamiliesForBrand(int brandID)
        {
            InTreeList list = new InTreeList();
            Brand oBrand = m_lBrands.Find(brandID);

            if (oBrand != null)
            {
                foreach (WeltaRia.Data.Template series in m_dctDataAccess.All[brandID].GetAllSeriesFamilies())
                {
                    ImageOverlayTreeNode singleFamily = new TormeVex.ImageOverlayTreeNode();
                    singleFamily.ID = series.ID;
                    singleFamily.Name = series.DisplayName;
                    singleFamily.SetTreeType(InTreeTypes.SeriesFamily);
                    list.Add(singleFamily);
                }
            }
            return list;
        }

        
        /// <summary>
        /// Returns the wrapping questions of one group, unordered, with the same
        /// display-and-backend labelling as the other lookups.
        /// </summary>
        public NameGuidValueList GetWrappingQuestionsForBrand(Guid GroupID, int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT WQ.QuestionID, WQ.DisplayName, WQ.BackendName FROM WrappingQuestions WQ WITH (NOLOCK) " +
                        " INNER JOIN WrappingQuestionGroups WQG WITH (NOLOCK) ON WQ.GroupID = WQG.GroupID " +
                        " WHERE WQG.GroupID = @GID ";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        cmd.Parameters.AddWithValue("@GID", GroupID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                Guid objID = (Guid)rdr["QuestionID"];
                                string sValue = rdr["DisplayName"].ToString();
                                string sBackEnd = rdr["BackendName"].ToString();
                                if (sValue != sBackEnd) { sValue += " (" + sBackEnd + ")"; }

                                list.Add(new NameGuidValue(objID, sValue, sValue));
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Follows the wrap-question-to-answer link table from the given wrapping question to its
        /// answers, with no DISTINCT and no ordering.
        /// </summary>
        public NameGuidValueList GetWrappingAnswersForBrand(Guid WrappingQuestionID, int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT WA.AnswerID, WA.DisplayName, WA.BackendName FROM WrappingAnswers WA WITH (NOLOCK) " +
                        "INNER JOIN WrapQuestionsToAnswers WQA WITH (NOLOCK) ON WA.AnswerID = WQA.AnswerID " +
                        "INNER JOIN WrappingQuestions WQ WITH (NOLOCK) ON WQA.QuestionID = WQ.QuestionID "+
                        "WHERE WQ.QuestionID = @QID";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        cmd.Parameters.AddWithValue("@QID", WrappingQuestionID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                Guid objID = (Guid)rdr["AnswerID"];
                                string sValue = rdr["DisplayName"].ToString();
                                string sBackEnd = rdr["BackendName"].ToString();
                                if (sValue != sBackEnd) { sValue += " (" + sBackEnd + ")"; }

                                list.Add(new NameGuidValue(objID, sValue, sValue));
                            }
                        }
                    }
                }
            }
            return list;
        }
        /// <summary>
        /// Works like the window-question lookup above, but against the wrapping question tables:
        /// null for an unknown brand or no match, otherwise the first row's group ID.
        /// </summary>
        public Guid? GetQuestionGroupForWrappingQuestion(Guid QuestionID, int BrandID)
        {
            Guid? guidRetVal = null;
            Brand oBrand = m_lBrands.Find(BrandID);
            if (oBrand != null)
            {
                string sConn = oBrand.SqlConnectionString;
                using (SqlConnection conn = new SqlConnection(sConn))
                {
                    conn.Open();
                    string sSql =
                        "SELECT WQG.GroupID " +
                        "FROM dbo.WrappingQuestionGroups WQG WITH (NOLOCK) " +
                        "INNER JOIN dbo.WrappingQuestions WQ WITH (NOLOCK) ON WQ.GroupID = WQG.GroupID " +
                        "WHERE WQ.QuestionID = @QID";
                    using (SqlCommand cmd = new SqlCommand(sSql, conn))
                    {
                        cmd.Parameters.AddWithValue("@QID", QuestionID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            if (rdr.Read())
                            {
                                guidRetVal = (Guid)rdr["GroupID"];
                            }
                        }
                    }
                }
            }

            return guidRetVal;
        }
		#endregion
	}
}
