/*
 * Lists window, window group and general dimensions whose uomConvert flag is 1 and whose
 * MeasurementType is 3 or 4. Conforms sends one batch of three SELECTs on a single connection and
 * reads the result sets in order. Each set goes into its own StringBuilder, which receives a
 * heading before its first name. Every returned row adds one to the failed count, and the rule
 * conforms only when all three sets are empty.
 */
using System;
using System.Text;
using System.Data.SqlClient;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    /// <summary>
    /// Finds dimensions that allow metric-imperial conversions
    /// These can cause problems on matching callsize dimensions
    /// </summary>
    public class SkipConvertImperialMetricOnCallSizeDimension : WeltaRia.ARunPKConformanceRule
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
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;

            StringBuilder detailsWindowDimensions = new StringBuilder();
            StringBuilder detailsWindowGroupDimensions = new StringBuilder();
            StringBuilder detailsDimensions = new StringBuilder();
            // Stays false until the reads finish; it is set from the failed count after the
            // connection is closed.
            bool conforms = false;

            using (SqlConnection callSizeDimensionsConnection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                callSizeDimensionsConnection.Open();

                // The three SELECTs are read in this order below. The first must stay
                // WindowDimensions, the second WindowGroupDimensions and the third Dimensions, so
                // that each heading matches its rows. NOLOCK lets the reads run without taking
                // shared locks.
                StringBuilder commText = new StringBuilder();
                commText.AppendLine("SELECT DisplayName ");
                commText.AppendLine("FROM dbo.WindowDimensions WITH (NOLOCK) ");
                commText.AppendLine("WHERE uomConvert = 1 ");
                commText.AppendLine(" AND MeasurementType IN (3,4) ");
                commText.AppendLine("ORDER BY DisplayName ");

                commText.AppendLine();
                commText.AppendLine("SELECT DisplayName ");
                commText.AppendLine("FROM dbo.WindowGroupDimensions WITH (NOLOCK) ");
                commText.AppendLine("WHERE uomConvert = 1 ");
                commText.AppendLine(" AND MeasurementType IN (3,4) ");
                commText.AppendLine("ORDER BY DisplayName ");

                commText.AppendLine();
                commText.AppendLine("SELECT DisplayName ");
                commText.AppendLine("FROM dbo.Dimensions WITH (NOLOCK) ");
                commText.AppendLine("WHERE uomConvert = 1 ");
                commText.AppendLine(" AND MeasurementType IN (3,4) ");
                commText.AppendLine("ORDER BY DisplayName ");

                using (SqlCommand callSizeDimensionsCommand = new SqlCommand(commText.ToString(), callSizeDimensionsConnection))
                {
                    using (SqlDataReader Reader = callSizeDimensionsCommand.ExecuteReader())
                    {
                        // The reader starts on the first result set, so no NextResult call is
                        // needed before this loop. The heading is added when the first row
                        // arrives.
                        while (Reader.Read())
                        {
                            // One failed count covers all three sets, so sets with 2, 0 and 1 rows
                            // give 3.
                            failedRecordCount += 1;
                            if (detailsWindowDimensions.Length == 0)
                            {
                                detailsWindowDimensions.AppendLine(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheFollowingCallSizeWindowDimensionsAllowMetricImperialConversion);
                                detailsWindowDimensions.AppendLine();
                            }

                            // A NULL DisplayName fails the string cast.
                            detailsWindowDimensions.AppendLine((string)Reader["DisplayName"]);
                        }

                        //Next Recordset
                        if (Reader.NextResult())
                        {
                            // Runs only if NextResult found a second set; the third set is reached
                            // the same way.
                            while (Reader.Read())
                            {
                                failedRecordCount += 1;
                                if (detailsWindowGroupDimensions.Length == 0)
                                {
                                    detailsWindowGroupDimensions.AppendLine(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheFollowingCallSizeWindowGroupDimensionsAllowMetricImperialConversion);
                                    detailsWindowGroupDimensions.AppendLine();
                                }

                                detailsWindowGroupDimensions.AppendLine((string)Reader["DisplayName"]);
                            }
                        }

                        //Next Recordset
                        if (Reader.NextResult())
                        {
                            while (Reader.Read())
                            {
                                failedRecordCount += 1;
                                if (detailsDimensions.Length == 0)
                                {
                                    detailsDimensions.AppendLine(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheFollowingCallSizeDimensionsAllowMetricImperialConversion);
                                    detailsDimensions.AppendLine();
                                }

                                detailsDimensions.AppendLine((string)Reader["DisplayName"]);
                            }
                        }

                    }
                }
            }
            conforms = (failedRecordCount == 0);

            // The three sections are joined with line breaks whether or not they have content, so
            // the message is never empty, even when the rule conforms. Empty sections leave only
            // the separators.
            message = detailsWindowDimensions.ToString()
                        + System.Environment.NewLine
                        + detailsWindowGroupDimensions.ToString()
                        + System.Environment.NewLine
                        + detailsDimensions.ToString();

            return conforms;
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
        public override bool Conforms(WeltaRia.AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            // This rule has no window-group form; this overload always throws.
            throw new Exception(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        #endregion Methods
    }
}
