using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// The branded database entries of one brand's version, as a flat list (web service) or
    /// keyed by the entries' own key fields (local).
    /// </summary>
    public class BrandParadigmPlusVersionDatabaseInfo : IDisposable
    {
        public BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionDatabaseInfoContext context)
        {
            Context = context;
            DatabaseInfosFlat = new List<BrandedParadigmPlusDatabaseInfo>();
            DatabaseInfos = new Dictionary<BrandedParadigmPlusDatabaseInfo, BrandedParadigmPlusDatabaseInfo>();
        }

        public BrandParadigmPlusVersionDatabaseInfoContext Context { get; private set; }

        public List<BrandedParadigmPlusDatabaseInfo> DatabaseInfosFlat { get; private set; }

        public Dictionary<BrandedParadigmPlusDatabaseInfo, BrandedParadigmPlusDatabaseInfo> DatabaseInfos { get; private set; }

        private SqlConnection m_oConnection;

        /// <summary>LineItemOptions' form: the brand version's own database (AllTablesLocal), or null.</summary>
        public BrandParadigmPlusVersionDatabaseInfo(SqlConnection connection, BrandParadigmPlusVersionDatabaseInfoContext context)
            : this(context)
        {
            m_oConnection = connection;
        }

        /// <summary>Lookups can be made: collected for the web service, or read from a local database.</summary>
        public bool IsValid()
        {
            return Context != BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal || m_oConnection != null;
        }

        /// <summary>
        /// Records a pending lookup and the row it fills; a lookup already held gets the row added
        /// instead of a second entry.
        /// </summary>
        public void AddInfo(BrandedParadigmPlusDatabaseInfo info, DataRow row)
        {
            BrandedParadigmPlusDatabaseInfo held;
            if (!DatabaseInfos.TryGetValue(info, out held))
            {
                held = info;
                DatabaseInfos.Add(held, held);
                DatabaseInfosFlat.Add(held);
            }
            held.AddRow(row);
        }

        // The AllTablesLocal lookups read the brand version's ParadigmPlus tables, as the version's
        // other readers do, and give for one entry what the web service's answer fills in for it:
        // the question group's, question's and answer's BackendNames, or the display name. Without a
        // connection (IsValid is false) the names stay empty.
        public void LoadQnA(BrandedParadigmPlusDatabaseInfoType type, Guid questionID, Guid answerID, ref string questionGroupBackendName, ref string questionBackendName, ref string answerBackendName)
        {
            string questions, answers, groups = null, questionIDColumn = "QuestionID";
            switch (type)
            {
                case BrandedParadigmPlusDatabaseInfoType.GrilleAppQnA:
                    questions = "GrilleAppQuestion";
                    answers = "GrilleAppAnswer";
                    break;
                case BrandedParadigmPlusDatabaseInfoType.WindowQnA:
                    questions = "Questions";
                    answers = "Answers";
                    groups = "QuestionGroups";
                    break;
                case BrandedParadigmPlusDatabaseInfoType.WrappingQnA:
                    questions = "WrappingQuestions";
                    answers = "WrappingAnswers";
                    groups = "WrappingQuestionGroups";
                    break;
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionBackendNames:
                    questions = "WindowDimensions";
                    answers = "WindowDimensionAnswers";
                    questionIDColumn = "DimensionID";
                    break;
                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionBackendNames:
                    questions = "Dimensions";
                    answers = "DimensionAnswers";
                    questionIDColumn = "DimensionID";
                    break;
                default:
                    throw (new Exception("Invalid type: " + type.ToString()));
            }
            if (m_oConnection == null)
                return;

            // Only the window and wrapping questions have groups; an empty AnswerID finds no answer.
            string sql = "SELECT " + (groups == null ? "''" : "QG.BackendName") + " AS QuestionGroupBackendName, Q.BackendName AS QuestionBackendName, A.BackendName AS AnswerBackendName " +
                         "FROM " + questions + " Q " +
                         (groups == null ? "" : "LEFT JOIN " + groups + " QG ON Q.GroupID = QG.GroupID ") +
                         "LEFT JOIN " + answers + " A ON A.AnswerID = @AnswerID " +
                         "WHERE Q." + questionIDColumn + " = @QuestionID";
            using (SqlCommand command = new SqlCommand(sql, m_oConnection))
            {
                command.Parameters.AddWithValue("@QuestionID", questionID);
                command.Parameters.AddWithValue("@AnswerID", answerID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        questionGroupBackendName = reader["QuestionGroupBackendName"].ToString();
                        questionBackendName = reader["QuestionBackendName"].ToString();
                        answerBackendName = reader["AnswerBackendName"].ToString();
                    }
                }
            }
        }

        public string LoadTemplateDisplayName(int templateType, int templateID)
        {
            return LoadName("SELECT DisplayName FROM Templates WHERE [Type] = @Type AND ID = @ID", "@Type", templateType, "@ID", templateID);
        }

        public string LoadDimensionAnswerDisplayName(BrandedParadigmPlusDatabaseInfoType type, Guid answerID)
        {
            string answers = type == BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionDisplayName ? "DimensionAnswers" : "WindowDimensionAnswers";
            return LoadName("SELECT DisplayName FROM " + answers + " WHERE AnswerID = @AnswerID", "@AnswerID", answerID);
        }

        public string LoadMullValueDisplayName(Guid answerID)
        {
            return LoadName("SELECT DisplayName FROM MullValues WHERE MullID = @MullID", "@MullID", answerID);
        }

        public string LoadMullAnswer(int mullAnswerID)
        {
            return LoadName("SELECT BackendName FROM MullAnswers WHERE AnswerID = @AnswerID", "@AnswerID", mullAnswerID);
        }

        /// <summary>The one name the query reads, given as parameter name and value pairs; empty where there is none.</summary>
        private string LoadName(string sql, params object[] parameters)
        {
            if (m_oConnection == null)
                return String.Empty;
            using (SqlCommand command = new SqlCommand(sql, m_oConnection))
            {
                for (int i = 0; i < parameters.Length; i += 2)
                    command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1]);
                return Convert.ToString(command.ExecuteScalar());
            }
        }

        public void Dispose()
        {
            m_oConnection = null;
        }
    }
}
