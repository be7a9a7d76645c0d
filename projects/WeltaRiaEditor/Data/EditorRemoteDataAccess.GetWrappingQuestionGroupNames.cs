/*
 * Reads lookup lists for a rule editor from a SQL Server database and writes rules back to it.
 * Each method that queries directly opens its own connection from the shared
 * m_sPPlusConnectionString, runs one SELECT, maps each row into a name/ID item, and disposes the
 * reader, command and connection before returning. That connection string is the only state these
 * methods share. The series, product type, shape, product configuration and offset-group methods
 * run no SQL themselves; they reshape the templates returned by GetTemplatesByType or
 * GetTemplatesByGroupId. SaveRule writes on one connection in a fixed order: rule metadata, then
 * type-specific action data, then a delete and full rewrite of the rule's conditions.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.Data;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region IEditorDataAccess methods

        /// <summary>
        /// Gets the wrapping question group names.
        /// </summary>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetWrappingQuestionGroupNames()
        {
            // The list is created before the query runs, so an empty table yields an empty list
            // rather than null.
            var wGetWrappingQuestionGroupNames = new TormeVex.NameValue.NameGUIDList();

            // A new connection is opened and disposed for every call; disposing it returns the
            // physical connection to the ADO.NET pool when pooling is on, so repeated calls stay
            // cheap.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // This query always sorts by BackendName, unlike the question-name methods, where
                // sorting is optional.
                string sSQL = "SELECT GroupID, BackendName FROM WrappingQuestionGroups " +
                    "ORDER BY BackendName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        // Read advances one row at a time and returns false after the last row, so
                        // the loop body runs once per group row.
                        while (oDataReader.Read())
                        {
                            // Columns are read by position, so the SELECT column order (GroupID
                            // first, BackendName second) must not change. A NULL BackendName
                            // becomes an empty string because DBNull.ToString returns empty, while
                            // a NULL GroupID makes GetGuid throw.
                            wGetWrappingQuestionGroupNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0)
                            });
                        }
                    }
                }
            }

            return wGetWrappingQuestionGroupNames;
        }

        /// <summary>
        /// Get list of the wrapping questions of a question group.
        /// </summary>
        /// <param name="questionGroupID">The question group ID.</param>
        /// <param name="multiChoiceOnly">Only multiple choice questions.</param>
        /// <param name="sortByName">Sort by backend name.</param>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetWrappingQuestionNames(Guid questionGroupID, bool multiChoiceOnly, bool sortByName)
        {
            var wWrappingQuestionNames = new TormeVex.NameValue.NameGUIDList();
            // The trailing space after @groupID is needed: the clauses appended below are joined
            // by plain string concatenation and would otherwise run into the parameter name.
            string sSQL = "SELECT QuestionID, BackendName, QuestionType FROM WrappingQuestions " +
                    "WHERE GroupID = @groupID ";
            // With both flags set, the final text is "... WHERE GroupID = @groupID  AND
            // (QuestionType = 0 OR QuestionType = 3) ORDER BY BackendName ". The AND clause can
            // follow directly because the base query already has a WHERE.
            if (multiChoiceOnly)
            {
                sSQL += " AND (QuestionType = 0 OR QuestionType = 3) ";
            }

            // Without sortByName there is no ORDER BY, so SQL Server may return the rows in any
            // order. Callers that need a stable order must pass true.
            if (sortByName)
            {
                sSQL += "ORDER BY BackendName ";
            }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    // AddWithValue infers the SQL type from the Guid argument. Only the group ID
                    // is parameterised; the optional clauses are fixed text chosen by the two
                    // flags.
                    command.Parameters.AddWithValue("@groupID", questionGroupID);
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // QuantityValue carries the raw QuestionType column. Convert.ToInt32
                            // accepts any numeric column type, but it throws on a NULL
                            // QuestionType.
                            wWrappingQuestionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }

            return wWrappingQuestionNames;
        }

        /// <summary>
        /// Gets the wrapping answer names for question.
        /// </summary>
        /// <param name="questionID">The question ID.</param>
        /// <returns></returns>
        public KeyValuePair<string, string>[] GetWrappingAnswerNamesForQuestion(Guid questionID)
        {
            // Answers are collected into a List and copied to an array at the end, because the row
            // count is not known in advance.
            var wWrappingAnswerNamesForQuestion = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // DISTINCT applies to the (BackendName, DisplayName) pair. An answer linked to the
                // question through several join rows appears once, but two answers sharing a
                // BackendName with different DisplayNames both appear.
                string sSQL =
                        "SELECT DISTINCT " +
                        "WrappingAnswers.BackendName, WrappingAnswers.DisplayName " +
                        "FROM " +
                        "WrappingAnswers INNER JOIN WrapQuestionsToAnswers " +
                        "ON (WrapQuestionsToAnswers.AnswerID = WrappingAnswers.AnswerID) " +
                        "WHERE " +
                        "WrapQuestionsToAnswers.QuestionID = @questionID " +
                        "ORDER BY WrappingAnswers.DisplayName ";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    // The question ID is bound as a parameter. The join keeps only answers whose
                    // AnswerID has a link row for this QuestionID, so an unknown ID returns an
                    // empty array.
                    command.Parameters.AddWithValue("@questionID", questionID);
                    using (SqlDataReader rdr = command.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // The pair is stored with DisplayName as the key and BackendName as
                            // the value, the reverse of the SELECT column order; callers read Key
                            // as the text to show. Columns are read by name here, so reordering
                            // the SELECT does not matter.
                            wWrappingAnswerNamesForQuestion.Add(
                                new KeyValuePair<string, string>(rdr["DisplayName"].ToString(), rdr["BackendName"].ToString()));
                        }
                    }
                }
            }

            return wWrappingAnswerNamesForQuestion.ToArray();
        }

        /// <summary>
        /// Gets the grille app questionnames.
        /// </summary>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetGrilleAppQuestionNames(bool multiChoiceOnly, bool sortByName)
        {
            var wGrillAppQuestionNames = new TormeVex.NameValue.NameGUIDList();
            // Unlike the wrapping query, this base query has no WHERE, so the multi-choice filter
            // below must start with WHERE and each appended piece carries its own leading space.
            string sSQL = "SELECT QuestionID, BackendName, QuestionType FROM GrilleAppQuestion";
            if (multiChoiceOnly)
            {
                // With both flags set, the text becomes "SELECT ... FROM GrilleAppQuestion WHERE
                // (QuestionType = 0 OR QuestionType = 3) ORDER BY BackendName ". Without the flag,
                // all rows of the table are returned.
                sSQL += " WHERE (QuestionType = 0 OR QuestionType = 3)";
            }

            if (sortByName)
            {
                // Without sortByName the row order is whatever SQL Server returns.
                sSQL += " ORDER BY BackendName ";
            }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // The mapping is the same as in GetWrappingQuestionNames: BackendName
                            // becomes Name and the QuestionType column becomes QuantityValue.
                            wGrillAppQuestionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),       // QuestionID is GUID
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }

            return wGrillAppQuestionNames;
        }

        /// <summary>
        /// Gets the grille pattern Question names.
        /// </summary>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetGrillePatternQuestionNames(bool multiChoiceOnly, bool sortByName)
        {
            var wGrillPatternQuestionNames = new TormeVex.NameValue.NameGUIDList();
            // Built the same way as GetGrilleAppQuestionNames, but against the
            // GrillePatternQuestion table. The filter again opens with WHERE because the base text
            // has none.
            string sSQL = "SELECT QuestionID, BackendName, QuestionType FROM GrillePatternQuestion";
            if (multiChoiceOnly)
            {
                sSQL += " WHERE (QuestionType = 0 OR QuestionType = 3)";
            }

            if (sortByName)
            {
                sSQL += " ORDER BY BackendName ";
            }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // GetGuid throws on a NULL QuestionID and Convert.ToInt32 throws on a
                            // NULL QuestionType, so a single such row aborts the whole call.
                            wGrillPatternQuestionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),       // QuestionID is GUID
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }

            return wGrillPatternQuestionNames;
        }

        /// <summary>
        /// Returns every row of LayoutQuestions, with no filter and no ORDER BY, so the caller gets
        /// them in whatever order SQL Server returns them.
        /// </summary>
        public TormeVex.NameValue.NameGUIDList GetLayoutQuestionNames()
        {
            var wLayoutQuestionNames = new TormeVex.NameValue.NameGUIDList();

            // no guarantee that these question names are unique...
            string sSQL = "SELECT QuestionID, BackendName, QuestionType FROM LayoutQuestions";

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // Each row becomes one item even when its BackendName repeats another
                            // row's, so callers should match by ID, not by Name.
                            wLayoutQuestionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),       // QuestionID is GUID
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }
            return wLayoutQuestionNames;
        }

        /// <summary>
        /// Gets the grille app answer names for question.
        /// </summary>
        /// <param name="questionID">The question ID.</param>
        /// <returns></returns>
        public KeyValuePair<string, string>[] GetGrilleAppAnswerNamesForQuestion(Guid questionID)
        {
            var wAnswerNamesForQuestion = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // This follows the same join-and-DISTINCT pattern as
                // GetWrappingAnswerNamesForQuestion, over the GrilleAppAnswer and
                // GrilleAppQuestionToAnswer tables, sorted by DisplayName.
                string sSQL = "SELECT DISTINCT GrilleAppAnswer.BackendName, GrilleAppAnswer.DisplayName " +
                    "FROM GrilleAppAnswer INNER JOIN GrilleAppQuestionToAnswer ON (GrilleAppQuestionToAnswer.AnswerID = GrilleAppAnswer.AnswerID) " +
                    "WHERE GrilleAppQuestionToAnswer.QuestionID = @questionID " +
                    "ORDER BY GrilleAppAnswer.DisplayName ";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    command.Parameters.AddWithValue("@questionID", questionID);
                    using (SqlDataReader rdr = command.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // Key is DisplayName and Value is BackendName, matching the wrapping
                            // answer method, so callers can treat both results alike.
                            wAnswerNamesForQuestion.Add(
                                new KeyValuePair<string, string>(rdr["DisplayName"].ToString(), rdr["BackendName"].ToString()));
                        }
                    }
                }
            }

            return wAnswerNamesForQuestion.ToArray();
        }

        /// <summary>
        /// Gets the window dimension names.
        /// </summary>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetWindowDimensionNames()
        {
            var wWindowDimensionNames = new TormeVex.NameValue.NameGUIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // WindowDimensions also has a QuestionType column. It is copied into QuantityValue
                // just as it is for the question lists.
                string sSQL = "SELECT DimensionID, BackendName, QuestionType FROM WindowDimensions " +
                    "ORDER BY BackendName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            wWindowDimensionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }

            return wWindowDimensionNames;
        }

        /// <summary>
        /// Gets the window set dimension names.
        /// </summary>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetWindowSetDimensionNames()
        {
            var wWindowSetDimensionNames = new TormeVex.NameValue.NameGUIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // This query reads the Dimensions table and is always sorted by BackendName.
                string sSQL = "SELECT DimensionID, BackendName, QuestionType FROM Dimensions " +
                    "ORDER BY BackendName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            wWindowSetDimensionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }

            return wWindowSetDimensionNames;
        }

        /// <summary>
        /// Gets the window group dimension names.
        /// </summary>
        /// <returns></returns>
        public TormeVex.NameValue.NameGUIDList GetWindowGroupDimensionNames()
        {
            var wWindowGroupDimensionNames = new TormeVex.NameValue.NameGUIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // WindowGroupDimensions is read with the same column layout as the other dimension
                // tables: DimensionID, BackendName, QuestionType.
                string sSQL = "SELECT DimensionID, BackendName, QuestionType FROM WindowGroupDimensions " +
                    "ORDER BY BackendName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            wWindowGroupDimensionNames.Add(new TormeVex.NameValue.NameGUID()
                            {
                                Name = oDataReader[1].ToString(),
                                ID = oDataReader.GetGuid(0),
                                QuantityValue = Convert.ToInt32(oDataReader[2])
                            });
                        }
                    }
                }
            }

            return wWindowGroupDimensionNames;
        }

        /// <summary>
        /// Returns a plain List of NameID with integer IDs, sorted by Name, unlike the GUID-keyed
        /// lists above.
        /// </summary>
        public List<NameID> GetDrawingParametricNames()
        {
            var wDrawingParametricNames = new List<NameID>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                string sSQL = "SELECT ID, Name FROM DrawingParametrics " +
                    "ORDER BY Name";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // GetString and GetInt32 are strict. They throw on a NULL Name or ID,
                            // and on a column whose SQL type does not map to string or int, where
                            // the ToString and Convert calls used elsewhere would not.
                            wDrawingParametricNames.Add(new NameID()
                            {
                                Name = oDataReader.GetString(1),
                                ID = oDataReader.GetInt32(0)
                            });
                        }
                    }
                }
            }

            return wDrawingParametricNames;
        }

        /// <summary>
        /// Gets the series.
        /// </summary>
        /// <returns></returns>
        public KeyValuePair<string, int>[] GetSeries(bool ActiveOnly)
        {
            // ActiveOnly is passed straight through to GetTemplatesByType. The result keeps the
            // order in which that method yields the templates.
            List<KeyValuePair<string, int>> wSeries = new List<KeyValuePair<string, int>>();

            foreach (Template wTemplate in GetTemplatesByType(TemplateTypes.Series, ActiveOnly))
            {
                // Each series is given as its DisplayName paired with its integer template ID.
                wSeries.Add(new KeyValuePair<string, int>(wTemplate.DisplayName, wTemplate.ID));
            }

            return wSeries.ToArray();
        }

        /// <summary>
        /// Gets the offset group templates.
        /// </summary>
        /// <returns></returns>
        public KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>[] GetOffsetGroupAvailableTemplates(int GroupID)
        {
            // There is one bucket per template type that this method reports. The four buckets are
            // filled in a single pass over the group's templates.
            var wSeries = new List<KeyValuePair<string, int>>();
            var wProductTypes = new List<KeyValuePair<string, int>>();
            var wShapes = new List<KeyValuePair<string, int>>();
            var wProductConfigurations = new List<KeyValuePair<string, int>>();
            var wReturnValue = new List<KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>>();

            foreach (Template wTemplate in GetTemplatesByGroupId(GroupID))
            {
                // KeyValuePair is a struct, so List.Contains compares both the name and the ID.
                // For example, two templates ("Alpha", 5) count as a duplicate, but ("Alpha", 5)
                // and ("Alpha", 6) are both kept.
                var wKeyValuePair = new KeyValuePair<string, int>(wTemplate.DisplayName, wTemplate.ID);

                // A template whose Type matches none of the four cases is skipped without error.
                switch (wTemplate.Type)
                {
                    case TemplateTypes.Series:
                        // Duplicates within a type are dropped. The first occurrence keeps its
                        // position, so each bucket preserves the order of GetTemplatesByGroupId.
                        if (!wSeries.Contains(wKeyValuePair))
                        {
                            wSeries.Add(wKeyValuePair);
                        }
                        break;
                    case TemplateTypes.ProductTypes:
                        if (!wProductTypes.Contains(wKeyValuePair))
                        {
                            wProductTypes.Add(wKeyValuePair);
                        }
                        break;
                    case TemplateTypes.Shape:
                        if (!wShapes.Contains(wKeyValuePair))
                        {
                            wShapes.Add(wKeyValuePair);
                        }
                        break;
                    case TemplateTypes.ProductConfiguration:
                        if (!wProductConfigurations.Contains(wKeyValuePair))
                        {
                            wProductConfigurations.Add(wKeyValuePair);
                        }
                        break;
                }
            }

            // All four entries are always returned in this order (Series, ProductTypes, Shape,
            // ProductConfiguration), even when a bucket is empty, so callers can index the array
            // by position.
            wReturnValue.Add(new KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>(TemplateTypes.Series, wSeries));
            wReturnValue.Add(new KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>(TemplateTypes.ProductTypes, wProductTypes));
            wReturnValue.Add(new KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>(TemplateTypes.Shape, wShapes));
            wReturnValue.Add(new KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>(TemplateTypes.ProductConfiguration, wProductConfigurations));

            return wReturnValue.ToArray();
        }

        /// <summary>
        /// Gets the product types.
        /// </summary>
        /// <returns></returns>
        public KeyValuePair<string, ProductTypes>[] GetProductTypes(bool ActiveOnly)
        {
            List<KeyValuePair<string, ProductTypes>> wProductTypes = new List<KeyValuePair<string, ProductTypes>>();

            foreach (Template wTemplate in GetTemplatesByType(TemplateTypes.ProductTypes, ActiveOnly))
            {
                // The template ID is cast directly to the ProductTypes enum. C# allows the cast
                // even when no named member has that value, so unmatched IDs pass through as
                // unnamed enum values.
                wProductTypes.Add(
                    new KeyValuePair<string, ProductTypes>(wTemplate.DisplayName, (ProductTypes)wTemplate.ID));
            }

            return wProductTypes.ToArray();
        }

        /// <summary>
        /// Gets the shapes.
        /// </summary>
        /// <returns></returns>
        public KeyValuePair<string, WindowTypes>[] GetShapes(bool ActiveOnly)
        {
            List<KeyValuePair<string, WindowTypes>> wShapes = new List<KeyValuePair<string, WindowTypes>>();

            foreach (Template wTemplate in GetTemplatesByType(TemplateTypes.Shape, ActiveOnly))
            {
                // As in GetProductTypes, the integer ID is reinterpreted as a WindowTypes value
                // without any range check.
                wShapes.Add(
                    new KeyValuePair<string, WindowTypes>(wTemplate.DisplayName, (WindowTypes)wTemplate.ID));
            }

            return wShapes.ToArray();
        }

        /// <summary>
        /// Gets the product configurations.
        /// </summary>
        /// <returns></returns>
        public KeyValuePair<string, ProductConfigurations>[] GetProductConfigurations(bool ActiveOnly)
        {
            var wProductConfigurations =
                new List<KeyValuePair<string, ProductConfigurations>>();

            foreach (Template wTemplate in GetTemplatesByType(
                TemplateTypes.ProductConfiguration, ActiveOnly))
            {
                // As in GetProductTypes, the ID is cast to ProductConfigurations with no check
                // that a matching member exists.
                wProductConfigurations.Add(
                    new KeyValuePair<string, ProductConfigurations>(wTemplate.DisplayName, (ProductConfigurations)wTemplate.ID));
            }

            return wProductConfigurations.ToArray();
        }

        /// <summary>
        /// Get names list of all grille app templates.
        /// </summary>
        /// <returns></returns>
        public NameIDList GetGrilleAppNames()
        {
            NameIDList wGetGrilleAppNames = new NameIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // GAI is the ID column of GrilleApp. The rows are sorted by DisplayName before
                // they are mapped.
                string sSQL = "SELECT GAI, DisplayName FROM GrilleApp " +
                    "ORDER BY DisplayName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // Columns are read by name. Convert.ToInt32 accepts any numeric SQL
                            // type for GAI but throws if it is NULL.
                            wGetGrilleAppNames.Add(new TormeVex.NameValue.NameID()
                            {
                                Name = oDataReader["DisplayName"].ToString(),
                                ID = Convert.ToInt32(oDataReader["GAI"])
                            });
                        }
                    }
                }
            }

            return wGetGrilleAppNames;
        }

        /// <summary>
        /// Get name/id pairs of ALL Grille Pattern Types for rules.
        /// </summary>
        /// <returns></returns>
        public NameIDList GetGrillePatternNames()
        {
            var wGetGrillePatternNames = new TormeVex.NameValue.NameIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // This is the same shape as GetGrilleAppNames, with GPI as the ID column of
                // GrillePattern.
                string sSQL = "SELECT GPI, DisplayName FROM GrillePattern " +
                    "ORDER BY DisplayName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            wGetGrillePatternNames.Add(new TormeVex.NameValue.NameID()
                            {
                                Name = oDataReader["DisplayName"].ToString(),
                                ID = Convert.ToInt32(oDataReader["GPI"])
                            });
                        }
                    }
                }
            }

            return wGetGrillePatternNames;
        }

        /// <summary>
        /// Gets the step set names.
        /// </summary>
        /// <returns></returns>
        public KeyValuePair<string, int>[] GetStepSetNames()
        {
            var wStepSetNames = new List<KeyValuePair<string, int>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // StepSets rows are returned sorted by DisplayName, each one paired with its
                // integer ID.
                string sSQL = "SELECT ID, DisplayName FROM StepSets " +
                    "ORDER BY DisplayName";

                using (SqlCommand command = new SqlCommand(sSQL, conn))
                {
                    using (SqlDataReader oDataReader = command.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // The ID is converted by formatting it as text and parsing it back. A
                            // NULL ID gives an empty string, and int.Parse then throws a
                            // FormatException.
                            wStepSetNames.Add(
                                new KeyValuePair<string, int>(oDataReader["DisplayName"].ToString(),
                                    int.Parse(oDataReader["ID"].ToString())));
                        }
                    }
                }
            }

            return wStepSetNames.ToArray();
        }

        /// <summary>
        /// Saves a rule to the database
        /// </summary>
        public void SaveRule(RuleDefinition RuleToSave)
        {
            // Every save step below reuses this single open connection, and the steps run strictly
            // in sequence.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // Save the rule meta data.  New rule, or update an existing one.
                SaveRuleMetaData(conn, RuleToSave);

                // Group rules save only metadata and conditions. No action information of any kind
                // is written for them.
                if (!RuleToSave.IsGroup)
                {
                    // Save the rule information
                    SaveBasicRuleActionInformation(conn, RuleToSave);

                    // The type tests run in order and only the first match is saved. A null
                    // ActionInformation, or a type not listed here, leaves only the basic action
                    // information written.
                    if (RuleToSave.ActionInformation is PricingRuleAction)
                    {
                        // Save the rule information
                        SavePricingRuleActionInformation(conn, RuleToSave);
                    }
                    else if (RuleToSave.ActionInformation is ADrawingRuleAction)
                    {
                        SaveDrawingRuleActionInformation(conn, RuleToSave);
                    }
                    else if (RuleToSave.ActionInformation is BOMRuleAction)
                    {
                        SaveBOMRuleActionInformation(conn, RuleToSave);
                    }
                    else if (RuleToSave.ActionInformation is LimitationRuleAction)
                    {
                        SaveLimitationRuleActionInformation(conn, RuleToSave);
                    }
                    else if (RuleToSave.ActionInformation is EntryDoorRuleAction)
                    {
                        SaveEntryDoorRuleActionInformation(conn, RuleToSave);
                    }
                }

                // Delete out all the conditions, since the user may have removed conditions
                // when they edited the rule earlier in the editor.  We just always
                // want to replace the whole set of conditions for the rule
                // and keep it simple in the db and here in the editor.
                DeleteAllRuleConditions(conn, RuleToSave.RuleID);

                // The conditions have already been deleted at this point. If ConditionInformation
                // is null, the rule is therefore left with no conditions at all, rather than
                // keeping its old ones.
                if (RuleToSave.ConditionInformation != null)
                {
                    // Save conditions and condition designation (args for complicated conditions).
                    SaveConditions(conn, RuleToSave);
                }
            }
        }

        /// <summary>
        /// Inserts one SimpleRuleConditions row on a connection the caller has already opened. It
        /// then copies the new identity value into conditionDesignation.ID, so the caller's object
        /// changes as a side effect.
        /// </summary>
        private static void SaveSimpleRuleConditionDesignation(SqlConnection conn, SimpleRuleConditionDesignations conditionDesignation)
        {
            // The column list and the VALUES list must name the same 35 columns in the same order.
            // Adding a condition means adding it to both lists and binding a matching parameter
            // below.
            StringBuilder simpleConditionDesignationInsertSQL = new StringBuilder();
            simpleConditionDesignationInsertSQL.AppendLine("INSERT INTO SimpleRuleConditions (SeriesCondition, ProductTypeCondition, ShapeCondition, BaseProductTypeCondition, SubUnitTypeCondition, ");
            simpleConditionDesignationInsertSQL.AppendLine("ProductConfigurationCondition, WindowLocationCondition, ShapeGroupCondition, CustomSizingCondition, CustomConditionCondition, SubUnitNameCondition,");
            simpleConditionDesignationInsertSQL.AppendLine("SourceQuestionCondition, QuoteEffectiveDateCondition, CustomCalculationCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",MullLengthCondition,MullThicknessCondition,MullOptionCondition,MullOrientationCondition,MullTypeCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",ProductGroupCondition,WrappingWidthCondition,WrappingHeightCondition,WindowGroupWidthCondition,WindowGroupHeightCondition,CheckManufacturerUserCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",ClientCondition,ClientGroupingTypeCondition,PKClientGroupingCondition,ConfiguratorContextCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",LookRowCondition,ParentCultureCondition,ActionCodeCondition,DiscountCondition,PromotionCondition, DetailDrawingCondition)");
            simpleConditionDesignationInsertSQL.AppendLine("VALUES (@SeriesCondition, @ProductTypeCondition, @ShapeCondition, @BaseProductTypeCondition, @SubUnitTypeCondition, ");
            simpleConditionDesignationInsertSQL.AppendLine("@ProductConfigurationCondition, @WindowLocationCondition, @ShapeGroupCondition, @CustomSizingCondition, @CustomConditionCondition, @SubUnitNameCondition,");
            simpleConditionDesignationInsertSQL.AppendLine("@SourceQuestionCondition, @QuoteEffectiveDateCondition, @CustomCalculationCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",@MullLengthCondition,@MullThicknessCondition,@MullOptionCondition,@MullOrientationCondition,@MullTypeCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",@ProductGroupCondition,@WrappingWidthCondition,@WrappingHeightCondition,@WindowGroupWidthCondition,@WindowGroupHeightCondition,@CheckManufacturerUserCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",@ClientCondition,@ClientGroupingTypeCondition,@PKClientGroupingCondition,@ConfiguratorContextCondition");
            simpleConditionDesignationInsertSQL.AppendLine(",@LookRowCondition,@ParentCultureCondition,@ActionCodeCondition,@DiscountCondition,@PromotionCondition, @DetailDrawingCondition)");
            // SCOPE_IDENTITY returns the identity value generated by the INSERT in this same batch
            // and scope. That value overwrites the @ID that was passed in.
            simpleConditionDesignationInsertSQL.AppendLine("SELECT @ID = SCOPE_IDENTITY()");
            // Only this SELECT produces a result set; the INSERT and the variable assignment do
            // not. That is why ExecuteScalar reads the new ID from here.
            simpleConditionDesignationInsertSQL.AppendLine("SELECT @ID AS ID");

            using (SqlCommand command = new SqlCommand(simpleConditionDesignationInsertSQL.ToString(), conn))
            {
                // Parameter names are given without the @ prefix, which SqlClient accepts. Each
                // condition value is converted to an int before it is bound.
                command.Parameters.AddWithValue("SeriesCondition", System.Convert.ToInt32(conditionDesignation.SeriesCondition));
                command.Parameters.AddWithValue("ProductTypeCondition", System.Convert.ToInt32(conditionDesignation.ProductTypeCondition));
                command.Parameters.AddWithValue("ShapeCondition", System.Convert.ToInt32(conditionDesignation.ShapeCondition));
                command.Parameters.AddWithValue("BaseProductTypeCondition", System.Convert.ToInt32(conditionDesignation.BaseProductTypeCondition));
                command.Parameters.AddWithValue("SubUnitTypeCondition", System.Convert.ToInt32(conditionDesignation.SubUnitTypeCondition));
                command.Parameters.AddWithValue("ProductConfigurationCondition", System.Convert.ToInt32(conditionDesignation.ProductConfigurationCondition));
                command.Parameters.AddWithValue("WindowLocationCondition", System.Convert.ToInt32(conditionDesignation.WindowLocationCondition));
                command.Parameters.AddWithValue("ShapeGroupCondition", System.Convert.ToInt32(conditionDesignation.ShapeGroupCondition));
                command.Parameters.AddWithValue("CustomSizingCondition", System.Convert.ToInt32(conditionDesignation.CustomSizingCondition));
                command.Parameters.AddWithValue("CustomConditionCondition", System.Convert.ToInt32(conditionDesignation.CustomConditionCondition));
                command.Parameters.AddWithValue("SubUnitNameCondition", System.Convert.ToInt32(conditionDesignation.SubUnitNameCondition));
                command.Parameters.AddWithValue("SourceQuestionCondition", System.Convert.ToInt32(conditionDesignation.SourceQuestionCondition));
                command.Parameters.AddWithValue("QuoteEffectiveDateCondition", System.Convert.ToInt32(conditionDesignation.QuoteEffectiveDateCondition));
                command.Parameters.AddWithValue("CustomCalculationCondition", System.Convert.ToInt32(conditionDesignation.CustomCalculationCondition));

                command.Parameters.AddWithValue("MullLengthCondition", System.Convert.ToInt32(conditionDesignation.MullLengthCondition));
                command.Parameters.AddWithValue("MullThicknessCondition", System.Convert.ToInt32(conditionDesignation.MullThicknessCondition));
                command.Parameters.AddWithValue("MullOptionCondition", System.Convert.ToInt32(conditionDesignation.MullOptionCondition));
                command.Parameters.AddWithValue("MullOrientationCondition", System.Convert.ToInt32(conditionDesignation.MullOrientationCondition));
                command.Parameters.AddWithValue("MullTypeCondition", System.Convert.ToInt32(conditionDesignation.MullTypeCondition));
                command.Parameters.AddWithValue("ProductGroupCondition", System.Convert.ToInt32(conditionDesignation.ProductGroupCondition));
                command.Parameters.AddWithValue("WrappingWidthCondition", System.Convert.ToInt32(conditionDesignation.WrappingWidthCondition));
                command.Parameters.AddWithValue("WrappingHeightCondition", System.Convert.ToInt32(conditionDesignation.WrappingHeightCondition));
                command.Parameters.AddWithValue("WindowGroupWidthCondition", System.Convert.ToInt32(conditionDesignation.WindowGroupWidthCondition));
                command.Parameters.AddWithValue("WindowGroupHeightCondition", System.Convert.ToInt32(conditionDesignation.WindowGroupHeightCondition));
                command.Parameters.AddWithValue("CheckManufacturerUserCondition", System.Convert.ToInt32(conditionDesignation.CheckManufacturerUserCondition));
                command.Parameters.AddWithValue("ClientCondition", System.Convert.ToInt32(conditionDesignation.ClientCondition));
                command.Parameters.AddWithValue("ClientGroupingTypeCondition", System.Convert.ToInt32(conditionDesignation.ClientGroupingTypeCondition));
                command.Parameters.AddWithValue("PKClientGroupingCondition", System.Convert.ToInt32(conditionDesignation.PKClientGroupingCondition));
                command.Parameters.AddWithValue("ConfiguratorContextCondition", System.Convert.ToInt32(conditionDesignation.ConfiguratorContextCondition));
                command.Parameters.AddWithValue("LookRowCondition", System.Convert.ToInt32(conditionDesignation.LookRowCondition));
                command.Parameters.AddWithValue("ParentCultureCondition", System.Convert.ToInt32(conditionDesignation.ParentCultureCondition));
                command.Parameters.AddWithValue("ActionCodeCondition", System.Convert.ToInt32(conditionDesignation.ActionCodeCondition));
                command.Parameters.AddWithValue("DiscountCondition", System.Convert.ToInt32(conditionDesignation.DiscountCondition));
                command.Parameters.AddWithValue("PromotionCondition", System.Convert.ToInt32(conditionDesignation.PromotionCondition));
                command.Parameters.AddWithValue("DetailDrawingCondition", System.Convert.ToInt32(conditionDesignation.DetailDrawingCondition));

                // ID is bound only so that @ID is declared with a type for the batch. Its incoming
                // value is replaced before it is read.
                command.Parameters.AddWithValue("ID", conditionDesignation.ID);
                // ExecuteScalar returns the first column of the first row of the first result set,
                // which is the new identity. The (int) cast works only if that value comes back
                // boxed as an int.
                int result = (int)command.ExecuteScalar();
                // For example, if the insert creates identity 42, the batch returns 42 and
                // conditionDesignation.ID becomes 42. A negative result leaves ID unchanged.
                if (result >= 0)
                {
                    conditionDesignation.ID = result;
                }
            }
        }

        #endregion
    }
}
