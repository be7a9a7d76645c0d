using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using TormeVex.PKConformanceRules;
using WeltaRia;


namespace PKConformanceRulesLibrary
{
    /// <summary>
    /// Validates that all images in the ProductTree and QuickCode tables exist on disk and are 
    /// referred to by valid links.
    /// </summary>
    public class ProductTreeNodesAndQuickCodesHaveValidImage : WeltaRia.ARunPKConformanceRule
    {
        public override PKEnvironment Environment
        {
            get;
            set;
        }

        public override PKConformanceRule ConformanceRule
        {
            get;
            set;
        }

        private ImageValidationHelper ivHelper
        {
            get;
            set;
        }

        /// <summary>
        /// These names must match the table labels that the product tree query returns, so that
        /// ValidateFromDatabase can sort its failures.
        /// </summary>
        private List<string> BuildTables()
        {
            List<string> tableList = new List<string>()
            {
                "Product Tree",
                "Quick Codes",
                "Fully Configured Quick Codes"
            };

            return tableList;
        }
    
        #region Conformance Overrides
        /// <summary>
        /// When implemented in a derived class, determines
        /// whether a PK meets the specific rule.
        /// </summary>
        /// <param name="message">Information describing the results of running the rule.</param>
        /// <param name="failedRecordCount">The number of records that failed " +
        ///                                  "testing against the rule.</param>
        /// <returns>False if the PK fails this rule, otherwise true.</returns>
        /// <exception cref="TormeVex.PKConformanceRules.InvalidRuleParameterException">if the Parameters of the 
        /// ConformanceRule are not valid.</exception>
        /// <remarks>Derived classes must implement this method.</remarks>
        /// <exception cref="System.Exception">if there is a problem testing the rule</exception>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            // The messageBuilder will internally build a validation message if any of the parameter validations fail.
            // Otherwise, it is essentially thrown away.
            string messageBuilder = string.Empty;
            List<string> tables = new List<string>();
            message = string.Empty;
            failedRecordCount = 0;
            StringBuilder sb = new StringBuilder();

            // First, check the parameters
            if (!ValidateParameters(out messageBuilder))
            {
                throw new InvalidRuleParameterException(messageBuilder);
            }

            // ivHelper is non-null here only because ValidateParameters creates it. Unlike the
            // other rules, this rule does not check that the image folder exists first.
            ivHelper.ImageDirectory = Environment.PKImagesPath;

            using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();
                string sqlCommand = ivHelper.GetProductTreeSqlCommand(false);
                using (SqlCommand command = new SqlCommand(sqlCommand, connection))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        //  Check that all of the tables have been added
                        tables = BuildTables();               
                        ivHelper.ValidateFromDatabase(reader, tables, sb, out failedRecordCount, true);
                        message = sb.ToString();

                       
                    }
                }
            }

                       
            // Return true if there were no failures
            return (failedRecordCount == 0);
        }

        /// <summary>
        /// When implemented in a derived class, determines
        /// whether a windowGroup meets the specific rule.
        /// </summary>
        /// <param name="windowGroup">The ProductSelection on which
        /// to run the conformance rule.</param>
        /// <param name="message">Information describing the results of running the rule.</param>
        /// <param name="failedRecordCount">The number of records that failed " +
        ///                                  "testing against the rule.</param>
        /// <returns>False if the windowGroup fails this rule, otherwise true.</returns>
        /// <exception cref="TormeVex.PKConformanceRules.InvalidRuleParameterException">if the Parameters of the 
        /// ConformanceRule are not valid.</exception>
        /// <remarks>Derived classes must implement this method.</remarks>
        /// <exception cref="System.Exception">if there is a problem testing the rule</exception>
        public override bool Conforms(WeltaRia.AWindowGroup windowGroup, out string message,
                                        out int failedRecordCount)
        {
            // This rule runs only against the whole PK, never against a single window group.
            throw new System.Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        /// <summary>
        /// When implemented in a derived class, validates all of the 
        /// parameters for the specific rule.
        /// </summary>
        /// <param name="message">Any error messages.</param>
        /// <returns>True if the parameters conform, otherwise false
        /// and the message parameter describes the errors.</returns>
        /// <remarks>Derived classes must implement this method.</remarks>
        public override bool ValidateParameters(out string message)
        {
            message = string.Empty;
            // If the ivHelper is null, we need to create an instance of it to use the Validate input parameter method
            if (ivHelper == null) { ivHelper = new ImageValidationHelper(); }
            return ivHelper.ValidateInputParamters(this.ConformanceRule.Parameters, out message);
        }


        #endregion Conformance Overrides
    }
}
