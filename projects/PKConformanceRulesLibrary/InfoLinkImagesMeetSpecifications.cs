using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using TormeVex.PKConformanceRules;
using WeltaRia;
using System.IO;

namespace PKConformanceRulesLibrary
{
    /// <summary>
    /// Tests images to ensure that they are in a specific location on disk.<para/>
    /// Validates that any help image referred to in the PK resides in the LearningModules directory
    /// underneath the PKImages directory.
    /// </summary>
    public class InfoLinkImagesMeetSpecifications : WeltaRia.ARunPKConformanceRule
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
        /// These names must match the table labels produced by GetInfoLinksSqlCommand. Adding a
        /// table to the query needs a matching entry here.
        /// </summary>
        private List<string> BuildTableList()
        {
            // Test each of the following tables for InfoLink images
            List<string> tableList = new List<string>()
            {
                "Window Dimension Answers",
                "Window Dimensions",
                "Windowsets",
                "Window Group Dimension Answers",
                "Window Group Dimensions",
                "Answers",
                "Questions",
                "Layout Questions",
                "Layout Answers",
                "Wrapping Answers",
                "Wrapping Questions",
                "Wrapping Question Groups",
                "Product Tree",
                "Brands",
                "Dimension Answers",
                "Dimensions",
                "Question Groups",
                "Answer Display Property Overrides",
                "Product List Tiles",
                "Product List Answers",
                "Product List Questions"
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
            List<string> tables = new List<string>();
            StringBuilder sb = new StringBuilder();
            string messageBuilder;
            /*
                This procedure consists of three parts.
                Part 1.)       Check the parameters
                Part 2.)       Retrieve the PK Images from the database
                Part 3.)       Validate the Images on drive                    
                    The image directory is configured from the Environment, ImagesDirectory property
            */

            // Part 1
            // First, check the parameters
            if (!ValidateParameters(out messageBuilder))
            {
                throw new InvalidRuleParameterException(messageBuilder);
            }
            // The image folder is checked after the parameters, so a parameter error is reported
            // first.
            if (!(new DirectoryInfo(Environment.PKImagesPath).Exists)) { throw new Exception(Strings.ThePKImagesPathForTheEnvironmentDoesNotExist); }

            ivHelper.ImageDirectory = Environment.PKImagesPath;

            message = string.Empty;
            failedRecordCount = 0;

            // Part 2
            // Now load the images from the database
            using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();
                string selectCommand = ivHelper.GetInfoLinksSqlCommand(false);
                using (SqlCommand command = new SqlCommand(selectCommand, connection))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        tables = BuildTableList();

                        // Part 3
                        ivHelper.ValidateFromDatabase(reader, tables, sb, out failedRecordCount, false);
                        message = sb.ToString();
                    }
                } // end using the sql command
            }

            // return true if the failed record count is zero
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
