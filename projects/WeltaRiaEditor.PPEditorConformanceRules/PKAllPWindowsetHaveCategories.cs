using System;
using System.Text;
using System.Data;
using WeltaRia;
using System.Data.SqlClient;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    class PKAllPWindowsetHaveCategories : ARunPKConformanceRule
    {
        #region Properties
        public override TormeVex.PKConformanceRules.PKEnvironment Environment
        {
            get;
            set;
        }

        public override TormeVex.PKConformanceRules.PKConformanceRule ConformanceRule
        {
            get;
            set;
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// This overload is made to handle "Script rule" PK conformance rules and "Cross Rule" PK conformance rules.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="failedRecordCount"></param>
        /// <returns></returns>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;

            StringBuilder sbMsg = new StringBuilder();

            using (SqlConnection dbConn = new SqlConnection(this.Environment.ParadigmPlusConnectionString))
            {
                dbConn.Open();
                SqlCommand dbComm = dbConn.CreateCommand();
                dbComm.CommandText = "SELECT Value FROM ConfiguratorSettings WHERE Name = N'RetailProductCategory'";
                if (dbComm.ExecuteScalar() == null)
                {
                    SqlCommand dbComm2 = dbConn.CreateCommand();
                    // Only window sets with TreeID of 0 or more are checked, and each one with no
                    // category link counts as one failure.
                    dbComm2.CommandText = "SELECT WindowSetID, Name FROM WindowSets where WindowSets.TreeID >= 0 AND not exists (SELECT * FROM WindowSetsToRetailProductCategories WHERE WindowSets.WindowSetID = WindowSetsToRetailProductCategories.WindowSetID)";
                    using (SqlDataReader reader = dbComm2.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            while (reader.Read())
                            {
                                if (sbMsg.Length == 0)
                                {
                                    sbMsg.AppendLine();
                                    sbMsg.AppendLine(string.Format(Strings.WindowsetsDontHaveCategoryDefined));
                                    sbMsg.AppendLine();
                                }

                                // A blank line is written before every entry, so entries are
                                // double-spaced in the message.
                                sbMsg.AppendLine();
                                sbMsg.AppendLine("ID: " + reader["WindowSetID"].ToString() + " Name: " + reader["Name"].ToString());

                                failedRecordCount++;
                            }
                        }
                    }
                }
            }

            message = sbMsg.ToString();

            return failedRecordCount == 0;

        }

        /// <summary>
        /// This overload is made to handle the "Check Window Group" PK conformance rule
        /// We use a window group object. We get the components to check this conformance rule. At the time
        /// we construct the plkArgument object, we will only pass in the relevant rule-specific lists
        /// All other lists will be empty.
        /// ConformanceRule object will have reference to the rule object
        /// </summary>
        /// <param name="windowGroup"></param>
        /// <param name="message"></param>
        /// <param name="failedRecordCount"></param>
        /// <returns></returns>
        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }
        #endregion Methods
    }
}
