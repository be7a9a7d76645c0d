using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Data.SqlClient;
using TormeVex.PKConformanceRules;
using WeltaRia;

namespace PKConformanceRulesLibrary
{
    /// <summary>
    /// Validates all of the Answer, Dimension Answer, Window and Window Group Dimension Answer 
    /// images to ensure that they have valid links to the images and that the images exist in the 
    /// directory configured on the Environment.
    /// </summary>
    public class AnswersHaveValidImage : WeltaRia.ARunPKConformanceRule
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
        /// Builds the table names handed to ValidateFromDatabase for the whole-PK answer check.
        /// Grille patterns are left out when skipGrillePattern is true, so the list matches the
        /// query that GetAnswersSqlCommand builds with the same flag.
        /// </summary>
        private List<string> BuildTableList(bool SkipGrillePattern)
        {
            List<string> tableList = new List<string>();
            tableList.Add(Strings.Answers);
            tableList.Add(Strings.DimensionAnswers);
            tableList.Add(Strings.GrilleAppAnswers);
            tableList.Add(Strings.GrilleApps);
            if (!SkipGrillePattern)
            {
                tableList.Add(Strings.GrillePatterns);
            }
            tableList.Add(Strings.LayoutAnswers);
            tableList.Add(Strings.MullAnswers);
            tableList.Add(Strings.Mulls);
            tableList.Add(Strings.MullValues);
            tableList.Add(Strings.RoomAnswers);
            tableList.Add(Strings.WindowDimensionAnswers);
            tableList.Add(Strings.WindowGroupDimensionAnswers);
            tableList.Add(Strings.WrappingAnswers);
            // This name is a literal rather than a Strings entry, so it is not covered when the
            // Strings resources change.
            tableList.Add("Answer Display Property Overrides");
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
            message = string.Empty;
            failedRecordCount = 0;
            string messageBuilder = string.Empty;
            // The helper is created lazily here as well as in ValidateParameters, so either entry
            // point can run first.
            if (ivHelper == null)
            {
                ivHelper = new ImageValidationHelper();
            }
            if (!ValidateParameters(out messageBuilder))
            {
                throw new InvalidRuleParameterException(messageBuilder);
            }
            // Fails early with an exception when the image folder is missing, instead of reporting
            // every image as a failure.
            if (!(new DirectoryInfo(Environment.PKImagesPath).Exists)) { throw new Exception(Strings.ThePKImagesPathForTheEnvironmentDoesNotExist); }

            ivHelper.ImageDirectory = Environment.PKImagesPath;
            
            // we need a string builder to store any files that fail the answer 
            StringBuilder messageBuilder1 = new StringBuilder();
            List<string> tables = new List<string>();
            // Grille patterns are skipped unless the count query below finds at least one
            // GrillePatternToWindow row with GPI above 1200. A null or zero count leaves the skip
            // in place.
            bool skipGrillePattern = true;

            using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();
                using (SqlCommand command = new SqlCommand("Select COUNT(WindowID) from GrillePatternToWindow Where GPI > 1200", connection))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // COUNT returns one row, but the read and the null check still guard
                        // against an empty or null result before GetInt32.
                        if (reader.Read() && !reader.IsDBNull(0) && reader.GetInt32(0) > 0)
                        {
                            skipGrillePattern = false;
                        }
                    }
                }


                // We need to determine the default values for Unanswered and Unanswered-1
                string answerOverride;
                string dimensionOverride;

                // The overrides must be read before the answer query runs, because they are passed
                // in as the @Answer and @Dimension parameters.
                RetrieveConstantOverrides(connection, out answerOverride, out dimensionOverride);

                string selectCommand = ivHelper.GetAnswersSqlCommand(false, skipGrillePattern);
                using (SqlCommand command = new SqlCommand(selectCommand, connection))
                {
                    // Pass the unanswered overrides to the query
                    command.Parameters.AddWithValue("@Answer", answerOverride);
                    command.Parameters.AddWithValue("@Dimension", dimensionOverride);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        //  Check that all of the tables have been added
                        tables = BuildTableList(skipGrillePattern);
                        // The helper writes each failing image into messageBuilder1 and sets
                        // failedRecordCount. The last argument is true here, as in the product
                        // tree rule, and false in the info-link rule.
                        ivHelper.ValidateFromDatabase(reader, tables, messageBuilder1, out failedRecordCount, true);
                        message = messageBuilder1.ToString();
                    }
                }
            }


            // true if there were no failures
            return (failedRecordCount == 0);
        }

        /// <summary>
        /// When implemented in a derived class, determines
        /// whether a PK meets the specific rule.
        /// </summary>
        /// <param name="windowGroup">The ProductSelection on which
        /// to run the conformance rule.</param>
        /// <param name="message">Information describing the results of running the rule.</param>
        /// <param name="failedRecordCount">The number of records that failed " +
        ///                                  "testing against the rule.</param>
        /// <returns>True if the windowGroup meets this rule, otherwise false.</returns>
        /// <exception cref="TormeVex.PKConformanceRules.InvalidRuleParameterException">if the Parameters of the 
        /// ConformanceRule are not valid.</exception>
        /// <remarks>Derived classes must implement this method.</remarks>
        /// <exception cref="System.Exception">if there is a problem testing the rule</exception>
        public override bool Conforms(AWindowGroup windowGroup, out string message,                                                 
                                        out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;
            string messageBuilder = string.Empty;
            // This flag is true when the answer should be validated and false when it should be
            // skipped. It is reset for every answer.
            bool ignoreUnanswered = true;
            string imgName = string.Empty;
            // These defaults are used whenever the PK database is not reached, or when PKLibrary
            // script 2 does not declare the constants.
            string unansweredOverride = "Unanswered";
            string unansweredDimOverride = "Unanswered-1";

            if (ivHelper == null)
            {
                ivHelper = new ImageValidationHelper();
            }
            if (!ValidateParameters(out messageBuilder))
            {
                throw new InvalidRuleParameterException(messageBuilder);
            }

            if (!(new DirectoryInfo(Environment.PKImagesPath).Exists)) { throw new Exception(Strings.ThePKImagesPathForTheEnvironmentDoesNotExist); }

            StringBuilder sb = new StringBuilder();
            ivHelper.ImageDirectory = Environment.PKImagesPath;

            // Read the unanswered overrides from the PK database when connected to SQL Server,
            // otherwise use the defaults
            if (Environment.ParadigmPlusConnectionString.ToLower().StartsWith("server"))
            {
                using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
                {
                    connection.Open();
                    RetrieveConstantOverrides(connection, out unansweredOverride, out unansweredDimOverride);
                }
            }
            else if (!ivHelper.IgnoreUnansweredAnswers)
            {
                sb.AppendLine();
                sb.AppendLine("Unable to load PK Script 2 to check for Unanswered Constant Overrides.");
                sb.AppendLine("Using the default of 'Unanswered' for answers and 'Unanswered-1' for dimensions.");
                sb.AppendLine();
            }

            // First, go through all of the windowgroup objects and collect any image names that 
            // exist in the wingow group attribute tables.
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (AWindow window in windowset.Windows)
                {
                    foreach (QuestionGroup qg in window.QuestionGroups)
                    {
                        foreach (Question q in qg.Questions)
                        {
                            QuestionTypes atype = q.QuestionType;
                            // Only Generic and Wall questions are checked here. Other question
                            // types are passed over.
                            if (atype == QuestionTypes.Generic ||
                                 atype == QuestionTypes.Wall)
                            {
                                foreach (Answer answer in q.GetVisibleAnswers())
                                {
                                    ignoreUnanswered = true;
                                    // Now we need to check to see if we've overwritten the back-end name
                                    // using the backend unanswered constant.  If we have, we need
                                    // to assign the proper constant to imgName for better error messages
                                    if (answer.BackendName == unansweredOverride)
                                    {
                                        imgName = answer.BackendName;
                                    }
                                    else
                                    {
                                        imgName = answer.DisplayName;
                                    }
                                    // When the helper is set to ignore unanswered answers, any
                                    // answer whose back-end name matches the override is skipped
                                    // and never counted.
                                    if (ivHelper.IgnoreUnansweredAnswers && answer.BackendName == unansweredOverride)
                                    {
                                        ignoreUnanswered = false;
                                    }

                                    if (ignoreUnanswered)
                                    {
                                        int failedCount = 0;
                                        // validate the image and update our count
                                        ivHelper.ValidateSingleImage(answer.HelpImage, " ", imgName, ref sb, out failedCount, true);
                                        failedRecordCount += failedCount;
                                    }  // Ignore unanswered answers
                                }  // end foreach answer answer                                
                            }  // end NonLayout
                        }  // end foreach question
                    }  // end foreach question group
                }  // end foreach window
            }  // end foreach window set

            // The message stays empty when there is nothing to report. It can also hold only the
            // unanswered-defaults note with zero failures.
            if (sb.Length > 0)
            {
                // Build the output message and tell if which image directory we used
                message = "Using Image Directory: " + ivHelper.ImageDirectory;
                message = message + System.Environment.NewLine + sb.ToString();                
            }

            // true if there were no failures
            return (failedRecordCount == 0);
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
            if (ivHelper == null)
            {
                ivHelper = new ImageValidationHelper();
            }
            // The whole-PK Conforms methods rely on this call to create ivHelper before they use
            // it.
            return ivHelper.ValidateInputParamters(this.ConformanceRule.Parameters, out message);
            
        }
        
        #endregion Conformance Overrides

        #region Private Helper Methods

        /// <summary>
        /// Due to a new unanswered dimension value, we need to determine the overrides for PK plugins 2 and 3 in 
        /// Pricer builds 8.55.1000.0 and newer
        /// </summary>
        /// <param name="connection">An OPEN connection to the TARGET database</param>
        /// <param name="answerOverride">The new unanswered value</param>
        /// <param name="dimensionOverride">The new unanswered size value</param>
        private void RetrieveConstantOverrides(SqlConnection connection, out string answerOverride, out string dimensionOverride)
        {
            String constantScript;
            answerOverride = "Unanswered";
            dimensionOverride = "Unanswered-1";

            using (SqlCommand cmd = new SqlCommand("SELECT Script FROM PKLibrary WHERE ID = 2", connection))
            {
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        // GetString throws if the Script column is null.
                        constantScript = reader.GetString(0); 
                        if (constantScript.Contains("UnansweredQuestionAnswerName"))
                        {
                            answerOverride = ParseConstant(constantScript, "UnansweredQuestionAnswerName");
                        }
                        if (constantScript.Contains("UnansweredDimensionAnswerName"))
                        {
                            dimensionOverride = ParseConstant(constantScript, "UnansweredDimensionAnswerName");
                        }
                    
                    }
                }
            }
        }

        /// <summary>
        /// Reads the value assigned to a constant in a PK script.
        /// </summary>
        /// <param name="script">A PK script from the database</param>
        /// <param name="constant">The name of the constant</param>
        private string ParseConstant(string script, string constant)
        {
            string constantValue = string.Empty;
            // Find the correct starting point
            int firstIndex = script.IndexOf(constant);

            // From the starting point, find the end of the string
            int secondIndex = script.IndexOf("\r\n", firstIndex);
            if (secondIndex < 0)
            {
                secondIndex = script.Length - 1;
            }

            // Using the two index values that we found, substring the line
            // where the constant was declared.
            string fullValue = script.Substring(firstIndex, secondIndex - firstIndex + 1);

            // Determine where the assignment was made so that the variable name and 
            // variable can be distinguished.
            int thirdIndex = fullValue.IndexOf("=");
            // Remove any quotes and trim the whitespace

            constantValue = fullValue.Substring(thirdIndex + 1).Replace("\"", "").Trim();

            return constantValue;
        }
        #endregion Private Helper Methods

    }
}
