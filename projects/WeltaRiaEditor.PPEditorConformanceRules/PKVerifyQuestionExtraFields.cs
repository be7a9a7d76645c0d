/*
 * Checks question and dimension extra-field data in two ways: stored values that are not among the
 * allowed values for their field, and required fields that have no stored value. One batched query
 * returns eight result sets, four for each check, covering window questions, wrapping questions,
 * window dimensions and window-set dimensions. They are read in order through one reader, and
 * BuildMessage turns each set into a headed section and a row count. The non-empty sections are
 * joined in query order, and the rule passes only when all eight sets are empty.
 */
using System;
using System.Data.SqlClient;
using System.Text;
using WeltaRia;
using TormeVex.PKConformanceRules;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    class PKVerifyQuestionExtraFields : ARunPKConformanceRule
    {
        #region Overriden Method
        public override PKEnvironment Environment { get; set; }
        public override PKConformanceRule ConformanceRule { get; set; }
        #endregion Overriden Method

        /// <summary>
        /// Each of the eight builders holds one section, so message can be assembled in a fixed
        /// order after the reader closes.
        /// </summary>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;
            // Reused for every section, and added to failedRecordCount right after each
            // BuildMessage call.
            int failedCount;
            StringBuilder windowQuestionSb = new StringBuilder();
            StringBuilder wrappingQuestionSb = new StringBuilder();
            StringBuilder windowDimensionSb = new StringBuilder();
            StringBuilder windowsetDimensionSb = new StringBuilder();
            StringBuilder windowQuestionReqFieldSb = new StringBuilder();
            StringBuilder wrappingQuestionReqFieldSb = new StringBuilder();
            StringBuilder windowDimReqFieldSb = new StringBuilder();
            StringBuilder windowsetDimReqFieldSb = new StringBuilder();

            using (var connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();
                // Build Query
                StringBuilder strbQuery = new StringBuilder();
                strbQuery.AppendLine("SELECT Q.DisplayName, EV.FieldName, EV.Value from QuestionExtraValues EV ");
                strbQuery.AppendLine("JOIN Questions Q on EV.QuestionID = Q.QuestionID ");
                // The allowed list is only the FieldValues of the field named in EV.FieldName.
                strbQuery.AppendLine("WHERE EV.Value NOT IN (SELECT EFV.FieldValue FROM QuestionExtraFieldValues EFV JOIN QuestionExtraFields EF ON  EFV.QuestionExtraFieldID = EF.QuestionExtraFieldID WHERE EF.FieldName = EV.FieldName) ");
                strbQuery.AppendLine();
                strbQuery.AppendLine("SELECT Q.DisplayName, EV.FieldName, EV.Value from QuestionExtraValues EV ");
                strbQuery.AppendLine("JOIN WrappingQuestions Q on EV.QuestionID = Q.QuestionID ");
                strbQuery.AppendLine("WHERE EV.Value NOT IN (SELECT EFV.FieldValue FROM QuestionExtraFieldValues EFV JOIN QuestionExtraFields EF ON  EFV.QuestionExtraFieldID = EF.QuestionExtraFieldID WHERE EF.FieldName = EV.FieldName) ");
                strbQuery.AppendLine();
                // Dimension values are stored in QuestionExtraValues under QuestionID, which is
                // matched here against DimensionID.
                strbQuery.AppendLine("SELECT D.DisplayName, EV.FieldName, EV.Value from QuestionExtraValues EV ");
                strbQuery.AppendLine("JOIN WindowDimensions D on EV.QuestionID = D.DimensionID ");
                strbQuery.AppendLine("WHERE EV.Value NOT IN (SELECT EFV.FieldValue FROM QuestionExtraFieldValues EFV JOIN QuestionExtraFields EF ON  EFV.QuestionExtraFieldID = EF.QuestionExtraFieldID WHERE EF.FieldName = EV.FieldName) ");
                strbQuery.AppendLine();
                strbQuery.AppendLine("SELECT D.DisplayName, EV.FieldName, EV.Value from QuestionExtraValues EV ");
                strbQuery.AppendLine("JOIN Dimensions D on EV.QuestionID = D.DimensionID ");
                strbQuery.AppendLine("WHERE EV.Value NOT IN (SELECT EFV.FieldValue FROM QuestionExtraFieldValues EFV JOIN QuestionExtraFields EF ON  EFV.QuestionExtraFieldID = EF.QuestionExtraFieldID WHERE EF.FieldName = EV.FieldName) ");
                strbQuery.AppendLine();
                // Pairs every question with every extra field, and the LEFT JOIN leaves Value NULL
                // where the question has no value for that field. Keeping only Required = 1 means
                // that 3 questions and one required field set on 2 of them give one row.
                strbQuery.AppendLine("SELECT Q.DisplayName, EF.FieldName FROM Questions Q ");
                strbQuery.AppendLine("CROSS JOIN QuestionExtraFields EF ");
                strbQuery.AppendLine("LEFT JOIN  QuestionExtraValues EV on EF.FieldName = EV.FieldName AND Q.QuestionID = EV.QuestionID ");
                strbQuery.AppendLine("WHERE EF.Required = 1 AND Value IS NULL ");
                strbQuery.AppendLine("ORDER BY Q.DisplayName, EF.FieldName ");
                strbQuery.AppendLine();
                strbQuery.AppendLine("SELECT Q.DisplayName, EF.FieldName FROM WrappingQuestions Q ");
                strbQuery.AppendLine("CROSS JOIN QuestionExtraFields EF ");
                strbQuery.AppendLine("LEFT JOIN  QuestionExtraValues EV on EF.FieldName = EV.FieldName AND Q.QuestionID = EV.QuestionID ");
                strbQuery.AppendLine("WHERE EF.Required = 1 AND Value IS NULL ");
                strbQuery.AppendLine("ORDER BY Q.DisplayName, EF.FieldName ");
                strbQuery.AppendLine();
                // DISTINCT stops a dimension that is linked to several windows from being listed
                // once per window.
                strbQuery.AppendLine("SELECT DISTINCT D.DisplayName, EF.FieldName FROM WindowDimensions D ");
                strbQuery.AppendLine("JOIN WindowsToDimensions WTD on D.DimensionID = WTD.DimensionID ");
                strbQuery.AppendLine("LEFT JOIN Templates t ON WTD.WindowID = t.WID ");
                strbQuery.AppendLine("CROSS JOIN QuestionExtraFields EF ");
                strbQuery.AppendLine("LEFT JOIN  QuestionExtraValues EV on EF.FieldName = EV.FieldName AND D.DimensionID = EV.QuestionID ");
                // A dimension is reported when any of its linked windows has no template row or
                // has an active template.
                strbQuery.AppendLine("WHERE EF.Required = 1 AND Value IS NULL AND (t.ID IS NULL OR t.Active = 1) ");
                strbQuery.AppendLine("ORDER BY D.DisplayName, EF.FieldName ");
                strbQuery.AppendLine();
                // Same check for window-set dimensions, linked through WindowSetsToDimensions and
                // matched to Templates by WindowSetID.
                strbQuery.AppendLine("SELECT DISTINCT D.DisplayName, EF.FieldName FROM Dimensions D ");
                strbQuery.AppendLine("JOIN WindowSetsToDimensions WTD on D.DimensionID = WTD.DimensionID ");
                strbQuery.AppendLine("LEFT JOIN Templates t ON WTD.WindowSetID = t.WID ");
                strbQuery.AppendLine("CROSS JOIN QuestionExtraFields EF ");
                strbQuery.AppendLine("LEFT JOIN  QuestionExtraValues EV on EF.FieldName = EV.FieldName AND D.DimensionID = EV.QuestionID ");
                strbQuery.AppendLine("WHERE EF.Required = 1 AND Value IS NULL AND (t.ID IS NULL OR t.Active = 1) ");
                strbQuery.AppendLine("ORDER BY D.DisplayName, EF.FieldName ");

                // The eight result sets come back in the order the SELECTs were appended, and the
                // blocks below depend on that order.
                using (var cmd = new SqlCommand(strbQuery.ToString(), connection))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Window Question detail results
                    windowQuestionSb.Append(BuildMessage(reader, Strings.WindowQuestionExtraFieldValueNotValid, out failedCount));
                    failedRecordCount = failedRecordCount + failedCount;
                    // BuildMessage here does not advance the reader, so each later section first
                    // calls NextResult. If no further set exists, that section's builder stays
                    // empty.
                    if (reader.NextResult())
                    {
                        // Wrapping Question detail results
                        wrappingQuestionSb.Append(BuildMessage(reader, Strings.WrappingQuestionExtraFieldValueNotValid, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }
                    if (reader.NextResult())
                    {
                        // Window Dimension detial results
                        windowDimensionSb.Append(BuildMessage(reader, Strings.WindowDimensionExtraFieldValueNotValid, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }

                    if (reader.NextResult())
                    {
                        // Windowset Dimension 
                        windowsetDimensionSb.Append(BuildMessage(reader, Strings.WindowsetDimensionExtraFieldValueNotValid, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }

                    if (reader.NextResult())
                    {
                        //windowQuestionReqFieldSb
                        windowQuestionReqFieldSb.Append(BuildMessage(reader, Strings.WindowQuestionsNotSetForRequiredExtraField, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }

                    if (reader.NextResult())
                    {
                        //wrappingQuestionReqFieldSb
                        wrappingQuestionReqFieldSb.Append(BuildMessage(reader, Strings.WrappingQuestionsNotSetForRequiredExtraField, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }

                    if (reader.NextResult())
                    {
                        //windowDimReqFieldSb
                        windowDimReqFieldSb.Append(BuildMessage(reader, Strings.WindowDimensionsNotSetForRequiredExtraField, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }

                    if (reader.NextResult())
                    {
                        //windowsetDimReqFieldSb
                        windowsetDimReqFieldSb.Append(BuildMessage(reader, Strings.WindowsetDimensionsNotSetForRequiredExtraField, out failedCount));
                        failedRecordCount = failedRecordCount + failedCount;
                    }
                }
            }

            // Conforms
            bool result = (failedRecordCount == 0);

            // Set up message
            if (windowQuestionSb.Length > 0)
                message = message + windowQuestionSb.ToString() + System.Environment.NewLine;
            // Empty sections are skipped, so message stays empty when the rule passes. Each
            // section that is present is followed by a newline.
            if (wrappingQuestionSb.Length > 0)
                message = message + wrappingQuestionSb.ToString() + System.Environment.NewLine;
            if (windowDimensionSb.Length > 0)
                message = message + windowDimensionSb.ToString() + System.Environment.NewLine;
            if (windowsetDimensionSb.Length > 0)
                message = message + windowsetDimensionSb.ToString() + System.Environment.NewLine;

            if (windowQuestionReqFieldSb.Length > 0)
                message = message + windowQuestionReqFieldSb.ToString() + System.Environment.NewLine;
            if (wrappingQuestionReqFieldSb.Length > 0)
                message = message + wrappingQuestionReqFieldSb.ToString() + System.Environment.NewLine;
            if (windowDimReqFieldSb.Length > 0)
                message = message + windowDimReqFieldSb.ToString() + System.Environment.NewLine;
            // The last section is appended without a trailing newline.
            if (windowsetDimReqFieldSb.Length > 0)
                message = message + windowsetDimReqFieldSb.ToString();

            return result;
        }

        /// <summary>
        /// Counts every row of the current result set and writes Error as the header once, before
        /// the first row. The row layout is chosen from the header text: text containing "extra
        /// field values that are not valid" lists name, field and value, and text containing
        /// "required extra fields" lists name and field. Any other text counts the rows without
        /// listing them. The caller is left to advance the reader.
        /// </summary>
        private string BuildMessage(SqlDataReader Reader, string Error, out int FailedCount)
        {
            StringBuilder Sb = new StringBuilder();
            FailedCount = 0;
            while (Reader.Read())
            {
                // Increase result count
                FailedCount++;

                // An empty builder means this is the first row, so the header goes in only once.
                if (Sb.Length == 0)
                {
                    Sb.AppendLine(Error);
                    Sb.AppendLine();
                }
                // The checks are case-sensitive substring tests on the resource text, so rewording
                // those Strings entries changes which layout is used.
                if (Error.Contains("extra field values that are not valid"))
                {
                    // Only the first four result sets have a Value column. The required-field sets
                    // must use the second layout.
                    Sb.AppendLine((string)Reader["DisplayName"] + " - Field: " + (string)Reader["FieldName"] + " - Value: " + (string)Reader["Value"]);
                }
                else if (Error.Contains("required extra fields"))
                {
                    Sb.AppendLine((string)Reader["DisplayName"] + " - " + (string)Reader["FieldName"]);
                }

            }
            return Sb.ToString();
        }

        /// <summary>
        /// Only the environment-wide overload is supported, and this one always throws.
        /// </summary>
        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }
    }
}
