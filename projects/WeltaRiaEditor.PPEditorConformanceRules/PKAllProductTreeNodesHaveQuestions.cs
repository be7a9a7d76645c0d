using System;
using System.Text;
using System.Data;
using WeltaRia;
using System.Data.SqlClient;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    class PKAllProductTreeNodesHaveQuestions : ARunPKConformanceRule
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
                // The command is not disposed here; it is released with the connection.
                SqlCommand dbComm = new SqlCommand("GetPathOfTreeNodesWithoutQuestions", dbConn);
                dbComm.CommandType = CommandType.StoredProcedure;
                using (SqlDataReader reader = dbComm.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            // The header and blank lines are written only before the first node,
                            // so with no rows the message stays empty.
                            if (sbMsg.Length == 0)
                            {
                                sbMsg.AppendLine();
                                sbMsg.AppendLine(string.Format(Strings.TheFollowingProductTreeNodesHaveNoQuestions));
                                sbMsg.AppendLine();
                            }
                            sbMsg.AppendLine((string)reader["NodeName"]);

                            failedRecordCount++;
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
