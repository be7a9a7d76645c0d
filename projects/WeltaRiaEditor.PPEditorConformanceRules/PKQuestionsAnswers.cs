/*
 * Reports questions and dimensions that have no answers, across nine question tables. Conforms
 * appends one SELECT per table to a single batch and runs it. It then walks the result sets in the
 * same order: each BuildMessage call reads one set, appends a titled list of display names, and
 * advances the reader to the next set. The failed count is the total number of unanswered rows
 * across all sets, and the rule conforms only when it is zero.
 */
using System;
using System.Text;
using WeltaRia;
using System.Data.SqlClient;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    class PKQuestionsAnswers : ARunPKConformanceRule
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

        #region Published Methods

        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;
            using (SqlConnection dbConn = new SqlConnection(this.Environment.ParadigmPlusConnectionString))
            {
                dbConn.Open();

                StringBuilder sbComm = new StringBuilder();
                // The order of these calls fixes the order of the result sets. It must match the
                // order of the BuildMessage calls below, or rows are reported under the wrong
                // table label.
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "GrilleAppQuestion", "GrilleAppQuestionToAnswer");
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "GrillePatternQuestion", "GrillePatternQuestionToAnswer");
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "LayoutQuestions", "LayoutQuestionsToAnswers");
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "MullQuestions", "MullQuestionsToMullAnswers");
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "RoomQuestions", "RoomQuestionsToRoomAnswers");
                // The two dimension tables link to their answers through DimensionID rather than
                // QuestionID.
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "DimensionID", "WindowDimensions", "WindowDimensionsToDimensionAnswers");
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "DimensionID", "WindowGroupDimensions", "WindowGroupDimensionsToDimensionAnswers");
                // Nine queries are appended here and nine BuildMessage calls follow, one per set.
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "Questions", "WindowQuestionsToAnswers");
                this.FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(sbComm, "QuestionID", "WrappingQuestions", "WrapQuestionsToAnswers");

                using (SqlCommand dbComm = new SqlCommand(sbComm.ToString(), dbConn))
                {
                    using (SqlDataReader reader = dbComm.ExecuteReader())
                    {
                        // The same out variable is reused for every set. BuildMessage resets it to
                        // zero before reading, so each addition covers only one set.
                        int localFailedRecordCount = 0;
                        StringBuilder sbMsg = new StringBuilder();
                        this.BuildMessage(sbMsg, reader, Strings.GrilleApp, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.GrillePattern, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.Layout, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.Mulls, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.Room, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.WindowDimensions, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.WindowGroup, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.Window, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        this.BuildMessage(sbMsg, reader, Strings.Wrapping, out localFailedRecordCount);
                        failedRecordCount += localFailedRecordCount;

                        // An empty set adds nothing to sbMsg, so the message stays empty when
                        // every set is empty.
                        message = sbMsg.ToString();
                    }
                }
            }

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
            // This rule has no window-group form; this overload always throws.
            throw new Exception(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        #endregion Published Methods

        #region Unpublished Methods
        /// <summary>
        /// Reads the reader's current result set to its end, then calls NextResult so the next call
        /// starts on the following set. The title and trailing blank line are written only when the
        /// set has at least one row. A NULL DisplayName fails the string cast.
        /// </summary>
        private void BuildMessage(StringBuilder sbMsg, SqlDataReader reader, string tableName, out int failedRecordCount)
        {
            StringBuilder sbTableMsg = new StringBuilder();
            failedRecordCount = 0;
            while (reader.Read())
            {
                if (sbTableMsg.Length == 0)
                {
                    sbTableMsg.AppendLine();
                    sbTableMsg.AppendLine(string.Format(Strings.TheFollowingQuestionsInTheTableHaveNoAnswers, tableName));
                    sbTableMsg.AppendLine();
                }
                sbTableMsg.AppendLine((string)reader["DisplayName"]);
                failedRecordCount++;
            }

            if (sbTableMsg.Length != 0)
            {
                sbTableMsg.AppendLine();
            }

            // After the last set NextResult returns false, and that result is not checked here.
            reader.NextResult();
            sbMsg.Append(sbTableMsg.ToString());
        }

        /// <summary>
        /// Appends an anti-join: the LEFT OUTER JOIN keeps questions with no matching mapping row,
        /// and the IS NULL test on the joined ID keeps only those. Only QuestionType 0 or 3 is
        /// checked. Names are inserted unquoted, so the arguments must be plain identifiers. NOLOCK
        /// lets the read run without taking shared locks.
        /// </summary>
        private void FormatEnsureAllQuestionsExistInQuestionsToAnswersTableSQLString(StringBuilder sbComm, string questionID, string questionsTableName, string questionsToAnswerTableName)
        {
            sbComm.AppendLine("SELECT Q.DisplayName ");
            sbComm.AppendLine("FROM " + questionsTableName + " AS Q WITH (NOLOCK) ");
            sbComm.AppendLine("LEFT OUTER JOIN " + questionsToAnswerTableName + " QTA WITH (NOLOCK) ON QTA." + questionID + " = Q." + questionID + " ");
            sbComm.AppendLine("WHERE (Q.QuestionType = 0 OR Q.QuestionType = 3) AND QTA." + questionID + " IS NULL ");
            sbComm.AppendLine();
        }
        #endregion Unpublished Methods

        #endregion Methods

    }
}
