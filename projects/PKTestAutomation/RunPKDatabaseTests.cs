using System;
using System.Linq;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.PKConformanceRules;
using WeltaRia.Log;
using System.Data.SqlClient;
using TormeVex.Brands;
using TormeVex.Configurator;

namespace PKTestAutomation
{
    /// <summary>
    /// Runs every database conformance rule of one template against a single brand, saves the
    /// results, and queues the report e-mail.
    /// </summary>
    public class RunPKDatabaseTests
    {
        #region members
        private clsApplicationObject m_oAppObject = null;
        private PKTestTemplate m_oTemplate = null;
        private LogUtility m_oLog = null;
        private WeltaRia.PKToolsConfig m_oPKToolsConfig = null;
        private WeltaRiaEditor.EditorAppObject m_oEditorApp = null;
        private PKAutomationHelper m_oHelper = null;
        #endregion members

        #region constructors
        public RunPKDatabaseTests(clsApplicationObject appObject, PKTestTemplate template, LogUtility log, PKAutomationHelper helper)
        {
            this.m_oAppObject = appObject;
            // Set before anything else uses the app object, so later calls see the test harness
            // flag.
            this.m_oAppObject.RunningFromTestHarness = true;
            this.m_oTemplate = template;
            this.m_oLog = log;

            // load the pk tools config
            this.m_oPKToolsConfig = new WeltaRia.PKToolsConfig(WeltaRia.PKToolsConfig.PKTools.PKAutomation);
            // Configuration must be loaded before the editor app is created, since that instance
            // is built from this config.
            this.m_oPKToolsConfig.LoadConfiguration();

            // create an editor app instance
            this.m_oEditorApp = WeltaRiaEditor.EditorAppObject.Instance(this.m_oAppObject.User, null, this.m_oPKToolsConfig);

            this.m_oHelper = helper;
        }
        #endregion constructors

        #region public methods
        /// <summary>
        /// Returns true only if the report e-mail was queued; rule failures and save errors do not
        /// change the result.
        /// </summary>
        public bool RunLogic()
        {
            // have to run by brand
            // to get the brand setup and environment
            // these are needed for running the PK rules
            PKConformanceRuleList allrules = m_oTemplate.DatabaseConformanceRules;
            PKConformanceRuleList pkrules;
            bool bRetVal = false;

            // the PKEnvironment object to pass it around
            // should be one per database
            PKEnvironment env;

            // get the brand for the template
            Brand brand = this.SetupBrands();

            // create the pkenvironment from the brand
            env = this.CreatePKEnvironment(brand);

            //  loop each rule
            pkrules = new PKConformanceRuleList();
            // Every rule ends up in the result list, passed or failed, so the saved results and
            // the report always hold one entry per template rule in template order.
            for (int i = 0; i < allrules.Count; i++)
            {
                PKConformanceRule rule = allrules[i];

                // set the rule defaults
                rule.RunOutputMessage = string.Empty;
                // Reset first so a rule reused from an earlier run never carries stale output into
                // this run.
                rule.FailedRecordCount = 0;

                // create the rule instance
                WeltaRia.ARunPKConformanceRule runRule = WeltaRia.PKConformanceRulesStatic.CreateRunConformanceRule(rule.Assembly, rule.Class);
                if (runRule != null)
                {
                    runRule.ConformanceRule = rule;
                    runRule.Environment = env;

                    bool conforms = false;
                    string msg;
                    int recordcount;

                    // catch if any exceptions get thrown
                    // accounts for PK rule exceptions and
                    // general exceptions
                    try
                    {
                        // An exception leaves conforms false, so a rule that throws is recorded as
                        // Fail with the exception message and zero failed records.
                        conforms = runRule.Conforms(out msg, out recordcount);
                    }
                    catch (Exception e)
                    {
                        msg = e.Message;
                        recordcount = 0;
                    }

                    // set the results and other info
                    if (conforms)
                        rule.RunStatus = RuleRunStatuses.Success;
                    else
                        rule.RunStatus = RuleRunStatuses.Fail;
                    rule.RunOutputMessage = msg;
                    rule.FailedRecordCount = recordcount;
                }
                else
                {
                    // FailedRecordCount stays at the 0 set above when the rule class cannot be
                    // created.
                    rule.RunStatus = RuleRunStatuses.Fail;
                    rule.RunOutputMessage = string.Format(Strings.CouldNotCreateInterfaceUsingAssembly0AndClass1, rule.Assembly, rule.Class);
                }

                pkrules.Add(rule);
            }

            // save the results
            SavePKConformanceRuleResults(pkrules, brand);

            // send an email of the test results
            bRetVal = this.m_oHelper.SendReportEmail(this.CreateConformanceTestResults(pkrules), EmailQueueNonQuoteReportTypes.PKConformanceRulesAuto);

            return bRetVal;
        }
        #endregion public methods

        #region private methods
        /// <summary>
        /// Returns null when no active brand matches the template's BrandID; later steps then fall
        /// back to the editor config connection and the unqualified image path.
        /// </summary>
        private Brand SetupBrands()
        {
            Brand retVal = null;

            using (SqlConnection conn = this.m_oEditorApp.GetOpenMainPPConnection())
            {
                // load a full brands list and set the connection to the current database
                BrandList brands = BrandsHelper.GetBrands(conn, BrandStatus.Active, null, false);
                // Points every brand at the current database's connection string, so the brand
                // returned below carries that connection.
                brands.SetSqlConnectionFromParadigmConnection(this.m_oPKToolsConfig.ParadigmPlusConnectionString);

                // find the right one from the list
                foreach (Brand b in brands)
                {
                    if (b.BrandID == this.m_oTemplate.BrandID)
                    {
                        retVal = b;
                        break;
                    }
                }
            }

            return retVal;
        }


        /// <summary>
        /// Builds one environment that all rules of this run share.
        /// </summary>
        private PKEnvironment CreatePKEnvironment(Brand brand)
        {
            // create the PKEnvironment object and set its members
            PKEnvironment env = new PKEnvironment();

            // the connection string used to get data
            if (brand != null)
            {
                env.ParadigmPlusConnectionString = brand.SqlConnectionString;
            }
            else
            {
                env.ParadigmPlusConnectionString = this.m_oEditorApp.Config.ParadigmPlusConnectionString;
            }

            // full path where pk images exist
            env.PKImagesPath = GetPKImagePath(brand);

            // brands must exist, only hotfix brand is a delta so we still need the full HF db
            // not sure why this is the case, but thats how PK Tools ConformanceRule processing works
            env.Brands = this.m_oEditorApp.Brands;

            return env;
        }


        /// <summary>
        /// Base is the current directory, which Main sets to the executable's folder, unless a
        /// debug app path is configured. The vendor backend name, when present, is appended as a
        /// subfolder, e.g. ...\Configurators\PP\Images\&lt;backend&gt;.
        /// </summary>
        private string GetPKImagePath(Brand brand)
        {
            string retVal = string.Empty;

            retVal = System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory(), "Configurators", "PP", "Images");
            if (!string.IsNullOrEmpty(m_oEditorApp?.Config?.DebugAppPath))
                retVal = System.IO.Path.Combine(m_oEditorApp.Config.DebugAppPath, "Configurators", "PP", "Images");

            if (brand != null && brand.PKVendorBackendName != null)
                retVal = System.IO.Path.Combine(retVal, brand.PKVendorBackendName);

            return retVal;
        }


        /// <summary>
        /// Errors are logged and mailed but not rethrown, so the report e-mail is still queued
        /// after a failed save.
        /// </summary>
        private void SavePKConformanceRuleResults(PKConformanceRuleList rules, Brand brand)
        {
            try
            {
                // Stays null for a missing brand, main DBs, hotfix main DBs, or a hotfix brand
                // with no BackendName match; results are then saved with no brand ID.
                int? brandID = null;

                // determine the brand id
                // hotfix dbs will not always have a brandid, so get the brand from main for that brand that has the brandid
                if (brand != null)
                {
                    // dont save for master or hotfix main dbs
                    // for hotfix dbs cant have a brandid, so .-- need to find the main one to save the results to.
                    if (!brand.IsHotFixMainDB && !brand.IsMainDB)
                    {
                        if (!brand.IsHotFix)
                            brandID = brand.BrandID;
                        else
                        {
                            // find the actual hotfix brand for this brand
                            foreach (Brand b in this.m_oEditorApp.Brands)
                            {
                                // Takes the first brand in the editor list with the same backend
                                // name; its ID stands in for the hotfix database's own.
                                if (b.BackendName == brand.BackendName)
                                {
                                    brandID = b.BrandID;
                                    break;
                                }
                            }
                        }
                    }
                }

                //save the data            
                m_oEditorApp.DataAccess.SavePKConformanceRuleResults(rules, this.m_oEditorApp.UserID, brandID, brand != null ? brand.IsHotFix : false);
            }
            catch (Exception e)
            {
                m_oLog.PostMessage(e.ToString());
                this.m_oHelper.SendErrorEmail(e.ToString());
            }
        }


        /// <summary>
        /// Wraps the rule results in a test session and returns its serialized form as the report
        /// payload.
        /// </summary>
        private string CreateConformanceTestResults(PKConformanceRuleList rulesList)
        {
            PKConformanceRuleTestSession session = new PKConformanceRuleTestSession();
            int testsessionid = 0;

            // get the session id
            if (rulesList.Count > 0)
            {
                // find a test session, if one was already assigned (in, which case they all should have been
                foreach (PKConformanceRule rule in rulesList)
                {
                    // Only the first non-null TestSessionID is used; the rest are assumed to
                    // match.
                    if (rule.TestSessionID != null)
                    {
                        testsessionid = (int)rule.TestSessionID;
                        break;
                    }
                }

                // get the test session if we were able to find one above
                if (testsessionid > 0)
                {
                    session = m_oEditorApp.DataAccess.GetPKConformanceRuleTestSession(testsessionid);
                }
            }

            // add each rule to session
            for (int i = 0; i < rulesList.Count; i++)
            {
                session.RuleResults.Add(rulesList[i]);

            }

            return session.GetSerialization();
        }
        #endregion private methods
    }
}
