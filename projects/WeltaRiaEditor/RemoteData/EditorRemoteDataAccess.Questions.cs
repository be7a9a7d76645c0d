using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The questions, dimensions and question groups the rule builder lists, over the tables and
    /// columns of the pieces' name lists (GetWindowQuestionNames, GetWindowDimensionNames...).
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        // The pieces' multiple-choice filter: question types 0 and 3.
        private const string MultiChoiceOnlyFilter = " WHERE (QuestionType = 0 OR QuestionType = 3)";

        public List<QuestionGroup> GetWindowQuestionGroups()
        {
            return ReadQuestionGroups("QuestionGroups");
        }

        public List<QuestionGroup> GetWrappingQuestionGroups()
        {
            return ReadQuestionGroups("WrappingQuestionGroups");
        }

        public Dictionary<Guid, List<Question>> GetWindowQuestionsByGroupId(bool multiChoiceOnly)
        {
            return GroupQuestions(ReadQuestions("SELECT QuestionID, GroupID, BackendName, DisplayName, QuestionType FROM Questions", multiChoiceOnly));
        }

        public Dictionary<Guid, List<Question>> GetWrappingQuestionsByGroupId(bool multiChoiceOnly)
        {
            return GroupQuestions(ReadQuestions("SELECT QuestionID, GroupID, BackendName, DisplayName, QuestionType FROM WrappingQuestions", multiChoiceOnly));
        }

        public List<Question> GetGrilleAppQuestions(bool multiChoiceOnly)
        {
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM GrilleAppQuestion", multiChoiceOnly);
        }

        public List<Question> GetGrillePatternQuestions(bool multiChoiceOnly)
        {
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM GrillePatternQuestion", multiChoiceOnly);
        }

        public List<Question> GetLayoutQuestions(bool multiChoiceOnly)
        {
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM LayoutQuestions", multiChoiceOnly);
        }

        public List<Question> GetExtensibleMullQuestions()
        {
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM MullQuestions", false);
        }

        public List<Question> GetWindowDimensions()
        {
            return ReadQuestionList("SELECT DimensionID AS QuestionID, BackendName, DisplayName, QuestionType FROM WindowDimensions", false);
        }

        public List<Question> GetWindowsetDimensions()
        {
            // Window set dimensions are the Dimensions table, as in GetWindowSetDimensionNames.
            return ReadQuestionList("SELECT DimensionID AS QuestionID, BackendName, DisplayName, QuestionType FROM Dimensions", false);
        }

        public List<Question> GetWindowgroupDimensions()
        {
            return ReadQuestionList("SELECT DimensionID AS QuestionID, BackendName, DisplayName, QuestionType FROM WindowGroupDimensions", false);
        }

        private List<QuestionGroup> ReadQuestionGroups(string table)
        {
            var groups = new List<QuestionGroup>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT GroupID, GroupName FROM " + table + " ORDER BY GroupOrder, BackendName", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        groups.Add(new QuestionGroup
                        {
                            GroupID = (Guid)reader["GroupID"],
                            GroupName = reader["GroupName"].ToString()
                        });
                    }
                }
            }
            return groups;
        }

        private List<Question> ReadQuestionList(string query, bool multiChoiceOnly)
        {
            var questions = new List<Question>();
            foreach (KeyValuePair<Guid, Question> question in ReadQuestions(query, multiChoiceOnly))
            {
                questions.Add(question.Value);
            }
            return questions;
        }

        /// <summary>
        /// The questions of the query ordered by backend name, each with its group's ID (empty
        /// where the table has no groups).
        /// </summary>
        private List<KeyValuePair<Guid, Question>> ReadQuestions(string query, bool multiChoiceOnly)
        {
            var questions = new List<KeyValuePair<Guid, Question>>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(query + (multiChoiceOnly ? MultiChoiceOnlyFilter : "") + " ORDER BY BackendName", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    bool grouped = query.Contains("GroupID");
                    while (reader.Read())
                    {
                        var question = new Question
                        {
                            QuestionID = (Guid)reader["QuestionID"],
                            BackendName = reader["BackendName"].ToString(),
                            DisplayName = reader["DisplayName"] == DBNull.Value ? null : reader["DisplayName"].ToString(),
                            QuestionType = reader["QuestionType"] == DBNull.Value ? default(QuestionTypes) : (QuestionTypes)Convert.ToInt32(reader["QuestionType"])
                        };
                        Guid groupID = grouped && reader["GroupID"] != DBNull.Value ? (Guid)reader["GroupID"] : Guid.Empty;
                        questions.Add(new KeyValuePair<Guid, Question>(groupID, question));
                    }
                }
            }
            return questions;
        }

        private static Dictionary<Guid, List<Question>> GroupQuestions(List<KeyValuePair<Guid, Question>> questions)
        {
            var byGroup = new Dictionary<Guid, List<Question>>();
            foreach (KeyValuePair<Guid, Question> question in questions)
            {
                List<Question> group;
                if (!byGroup.TryGetValue(question.Key, out group))
                {
                    group = new List<Question>();
                    byGroup.Add(question.Key, group);
                }
                group.Add(question.Value);
            }
            return byGroup;
        }
    }
}
