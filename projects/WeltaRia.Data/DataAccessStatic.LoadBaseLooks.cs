/*
 * Loads window-configurator settings through an open IDbConnection, which none of these methods
 * opens or closes: looks with their base looks, ratios and ordered ratio values,
 * size-recommendation awards, the window set that matches a window's identifiers, and step sets
 * with their steps and questions. Loading a look runs as a chain of queries, LoadLook →
 * LoadBaseLooks → LoadRatios → LoadRatioValues, and each step issues its own parameterized query
 * on the same connection. Where a library object is given, it may build the look and base-look
 * instances; otherwise the default Look and BaseLook types are used.
 */
using TormeVex.NameValue;
using WeltaRia.Data;
using WeltaRia.Error;
using WeltaRia.Install;
using WeltaRia.WindowClassLibrary;
using WeltaRia.WindowClassLibrary.WindowObject;
using WeltaRia.WindowClassLibrary.WindowObject.Dto;
using WeltaRia.WindowClassLibrary.WindowObject.Economical;
using WeltaRia.WindowClassLibrary.WindowObject.WindowQuestion;
using WeltaRia.WindowClassLibrary.WindowObject.WindowQuestion.Dto;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using WeltaRia.WindowCommon.Transform;
using System.Collections.Concurrent;
using WeltaRia.Common.ErrorHandling;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Finds the look mapped to a layout answer, then fills it with its ordered base looks and
        /// its own ratios; returns null when the answer maps to no look.
        /// </summary>
        public static ALook<ABaseLook, IStandardSizeRecommendation,IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection> LoadLook(Guid layoutAnswerID, IDbConnection ppConn, AVSALibrary libraryObject)
        {
            // -1 marks "no look found" and gates both the child loading and the return value
            // below.
            int lookID = -1;
            LookConfigurations lookConfiguration = LookConfigurations.Single;
            float? minWidth = null;
            float? maxWidth = null;
            float? minHeight = null;
            float? maxHeight = null;
            List<ABaseLook> baseLooks = null;
            List<Ratio> possibleRatios = null;

            // An answer mapped to several looks returns several rows, but only the first row read
            // is used.
            StringBuilder sb = new StringBuilder();//Get look from db
            sb.AppendLine("SELECT L.LookID, L.LookConfiguration, L.MinWidth, L.MaxWidth, L.MinHeight, L.MaxHeight");
            sb.AppendLine("FROM Looks L");
            sb.AppendLine("INNER JOIN WSLayoutAnswersToLooks WSLATL ON L.LookID = WSLATL.LookID");
            sb.AppendLine("WHERE WSLATL.LayoutAnswerID = @LayoutAnswerID");

            using (IDbCommand dbCmd = ppConn.CreateCommand())
            {
                dbCmd.CommandText = sb.ToString();
                IDbDataParameter param = dbCmd.CreateParameter();
                param.DbType = DbType.Guid;
                param.ParameterName = "LayoutAnswerID";
                param.Value = layoutAnswerID;
                dbCmd.Parameters.Add(param);
                using (IDataReader dr = dbCmd.ExecuteReader())
                {
                    // Only the first row is read; the Min/Max bounds stay null when their columns
                    // are DBNull, so null means the look has no bound.
                    if (dr.Read()) //load look
                    {
                        lookID = Convert.ToInt32(dr["LookID"]);
                        // The stored integer is cast to the enum without checking that it is a
                        // defined member.
                        lookConfiguration = (LookConfigurations)Convert.ToInt32(dr["LookConfiguration"]);
                        if (dr["MinWidth"] != DBNull.Value)
                        {
                            minWidth = Convert.ToSingle(dr["MinWidth"]);
                        }
                        if (dr["MaxWidth"] != DBNull.Value)
                        {
                            maxWidth = Convert.ToSingle(dr["MaxWidth"]);
                        }
                        if (dr["MinHeight"] != DBNull.Value)
                        {
                            minHeight = Convert.ToSingle(dr["MinHeight"]);
                        }
                        if (dr["MaxHeight"] != DBNull.Value)
                        {
                            maxHeight = Convert.ToSingle(dr["MaxHeight"]);
                        }
                    }
                }

                //Only care abouts these if there was a look
                if(lookID != -1)
                {
                    // This runs after the reader's using block has disposed it, so the nested
                    // queries do not open a second reader on the connection while this one is
                    // still open.
                    baseLooks = LoadBaseLooks(lookID, ppConn, libraryObject);
                    // false makes LoadRatios join LooksToRatios, so these are ratios of the look
                    // itself, not of its base looks.
                    possibleRatios = LoadRatios(lookID, false, ppConn);
                }
            }

            if(lookID != -1)
            {
                ConstructLookParameters lookParameters = new ConstructLookParameters()
                {
                    LookId = lookID,
                    Configuration = lookConfiguration,
                    MinWidth = minWidth,
                    MaxWidth = maxWidth,
                    MinHeight = minHeight,
                    MaxHeight = maxHeight,
                    BaseLooks = baseLooks,
                    PossibleRatios = possibleRatios
                };

                // A library object can supply its own ALook subtype; when the library is null, or
                // it returns null, the default Look is built from the same parameters.
                ALook<ABaseLook, IStandardSizeRecommendation, IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection> returnLook = libraryObject?.ConstructLook(lookParameters);
                if (returnLook == null)
                {
                    returnLook = new Look(lookParameters);
                }

                return returnLook;
            }
            else
            {
                // Callers must handle null for a layout answer that has no mapped look.
                return null;
            }
        }

        /// <summary>
        /// Returns the look's base looks sorted ascending by BaseLookNumber, each with its ratios
        /// loaded, and built by the library object when it returns one or as a default BaseLook
        /// otherwise.
        /// </summary>
        private static List<ABaseLook> LoadBaseLooks(int lookID, IDbConnection ppConn, AVSALibrary libraryObject)
        {
            List<ABaseLook> baseLooks = new List<ABaseLook>();

            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT BL.BaseLookID, BL.Name, BL.NumberWindows, BL.NumberDivisions, BL.LookConfiguration, LTBL.BaseLookNumber");
            sb.AppendLine("FROM BaseLooks BL");
            sb.AppendLine("INNER JOIN LooksToBaseLooks LTBL ON BL.BaseLookID = LTBL.BaseLookID");
            sb.AppendLine("WHERE LTBL.LookID = @LookID");

            using (IDbCommand dbCmd = ppConn.CreateCommand())
            {
                dbCmd.CommandText = sb.ToString();
                IDbDataParameter param = dbCmd.CreateParameter();
                param.DbType = DbType.Int32;
                param.ParameterName = "LookID";
                param.Value = lookID;
                dbCmd.Parameters.Add(param);

                // Rows are buffered into parallel lists so the reader is closed before LoadRatios
                // issues more commands on the same connection; SqlClient without MARS allows only
                // one open reader per connection. Index i refers to the same row in every list.
                List<int> baseLookIDs = new List<int>();
                List<string> baseLookNames = new List<string>();
                List<int> baseLookUnitCounts = new List<int>();
                List<int> baseLookDivisionsCounts = new List<int>();
                List<LookConfigurations> baseLookConfigurations = new List<LookConfigurations>();
                List<int> baseLookOrders = new List<int>();

                using (IDataReader dr = dbCmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        baseLookIDs.Add(Convert.ToInt32(dr["BaseLookID"]));
                        baseLookNames.Add(dr["Name"].ToString());
                        baseLookUnitCounts.Add(Convert.ToInt32(dr["NumberWindows"]));
                        baseLookDivisionsCounts.Add(Convert.ToInt32(dr["NumberDivisions"]));
                        // The configuration integer is cast to LookConfigurations without checking
                        // that it is a defined value.
                        baseLookConfigurations.Add((LookConfigurations) Convert.ToInt32(dr["LookConfiguration"]));
                        baseLookOrders.Add(Convert.ToInt32(dr["BaseLookNumber"]));
                    } 
                }

                Dictionary<int, ABaseLook> orderingDictionary = new Dictionary<int, ABaseLook>();
                for (int i = 0; i < baseLookIDs.Count; i++) //go through base looks in case we have more than one
                {
                    // true makes LoadRatios join BaseLookToRatios, so the ID passed is a base-look
                    // ID. This runs one ratio query per base look.
                    List<Ratio> possibleRatios = LoadRatios(baseLookIDs[i], true, ppConn);

                    ConstructBaseLookParameters baseLookParameters = new ConstructBaseLookParameters()
                    {
                        BaseLookId = baseLookIDs[i],
                        UnitCount = baseLookUnitCounts[i],
                        Name = baseLookNames[i],
                        Configuration = baseLookConfigurations[i],
                        PossibleRatios = possibleRatios
                    };

                    // The library object gets first chance to build the base look, as in LoadLook.
                    ABaseLook returnBaseLook = libraryObject?.ConstructBaseLook(baseLookParameters);
                    if (returnBaseLook == null)
                    {
                        returnBaseLook = new BaseLook(baseLookParameters);
                    }

                    // BaseLookNumber is the dictionary key, so two rows with the same number make
                    // Dictionary.Add throw ArgumentException.
                    orderingDictionary.Add(baseLookOrders[i], returnBaseLook);
                }

                //Double check ordering just in case it got jammed up
                List<int> orderKeys = orderingDictionary.Keys.ToList();
                // Sorting the keys fixes the order whatever order the rows arrived in: rows with
                // numbers 3, 1, 2 give base looks in the order 1, 2, 3. Gaps such as 1 and 5 just
                // give a two-element list.
                orderKeys.Sort();

                foreach(int key in orderKeys)
                {
                    baseLooks.Add(orderingDictionary[key]);
                }
            }

            return baseLooks;
        }

        /// <summary>
        /// Loads the ratios linked either to a look or to a base look, as isBaseLook selects, each
        /// with its ordered values; returns an empty list when none are linked.
        /// </summary>
        private static List<Ratio> LoadRatios(int lookID, bool isBaseLook, IDbConnection ppConn)
        {
            List<Ratio> possibleRatios = new List<Ratio>();

            StringBuilder sb = new StringBuilder();
            // The inner join with WSDimensionAnswersToRatios leaves out ratios that have no
            // dimension-answer mapping, and it returns one row per mapping, so a ratio mapped to
            // two answers becomes two Ratio objects.
            sb.AppendLine("SELECT R.RatioID, R.Name as RatioName, R.RatioConfiguration, R.RatioTypeID, WSDATR.DimensionID, WSDATR.AnswerID");
            sb.AppendLine("FROM Ratios R");
            sb.AppendLine("INNER JOIN WSDimensionAnswersToRatios WSDATR ON R.RatioID = WSDATR.RatioID");
            // Only the join table and its key column change; both branches bind the same @LookID
            // parameter, whose value is a base-look ID when isBaseLook is true.
            if (isBaseLook)
            {
                sb.AppendLine("INNER JOIN BaseLookToRatios BLTR ON R.RatioID = BLTR.RatioID");
                sb.AppendLine("WHERE BLTR.BaseLookID = @LookID");
            }
            else
            {
                sb.AppendLine("INNER JOIN LooksToRatios LTR ON R.RatioID = LTR.RatioID");
                sb.AppendLine("WHERE LTR.LookID = @LookID");
            }

            using (IDbCommand dbCmd = ppConn.CreateCommand())
            {
                dbCmd.CommandText = sb.ToString();
                IDbDataParameter param = dbCmd.CreateParameter();
                param.DbType = DbType.Int32;
                param.ParameterName = "LookID";
                param.Value = lookID;
                dbCmd.Parameters.Add(param);

                // Buffered into parallel lists for the same reason as in LoadBaseLooks:
                // LoadRatioValues needs the connection after this reader has closed.
                List<int> ratioIDs = new List<int>();
                List<string> ratioNames = new List<string>();
                List<LookConfigurations> ratioConfigurations = new List<LookConfigurations>();
                List<RatioTypes> ratioTypes = new List<RatioTypes>();
                List<Guid> ratioDimensionIDs = new List<Guid>();
                List<Guid> ratioAnswerIDs = new List<Guid>();

                using (IDataReader dr = dbCmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        ratioIDs.Add(Convert.ToInt32(dr["RatioID"]));
                        ratioNames.Add(dr["RatioName"].ToString());
                        ratioTypes.Add((RatioTypes) Convert.ToInt32(dr["RatioTypeID"]));
                        ratioConfigurations.Add((LookConfigurations) Convert.ToInt32(dr["RatioConfiguration"]));
                        // The GUID is rebuilt by parsing the column's text, so DimensionID and
                        // AnswerID must be non-null GUID strings; a DBNull becomes an empty
                        // string, which the Guid constructor rejects with FormatException.
                        ratioDimensionIDs.Add(new Guid(dr["DimensionID"].ToString()));
                        ratioAnswerIDs.Add(new Guid(dr["AnswerID"].ToString()));
                    }
                }

                //Go through ratios
                for (int i = 0; i < ratioIDs.Count; i++)
                {
                    // One further query per ratio row.
                    List<float> ratioValues = LoadRatioValues(ratioIDs[i], ppConn);

                    // The constructor takes configuration, answer ID and then type, which is not
                    // the order the columns were read in above.
                    Ratio ratio = new Ratio(ratioIDs[i], ratioNames[i], ratioConfigurations[i], ratioAnswerIDs[i], ratioTypes[i], ratioValues);
                    possibleRatios.Add(ratio);
                }
            }

            return possibleRatios;
        }

        /// <summary>
        /// Returns a ratio's values sorted ascending by RatioOrder; returns an empty list when the
        /// ratio has no rows.
        /// </summary>
        private static List<float> LoadRatioValues(int ratioID, IDbConnection ppConn)
        {
            List<float> ratioValues = new List<float>();
            Dictionary<int, float> orderingDictionary = new Dictionary<int, float>();
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT RV.RatioValue, RV.RatioOrder");
            sb.AppendLine("FROM RatioValues RV");
            sb.AppendLine("WHERE RV.RatioID = @RatioID");

            using (IDbCommand dbCmd = ppConn.CreateCommand())
            {
                dbCmd.CommandText = sb.ToString();
                IDbDataParameter param = dbCmd.CreateParameter();
                param.DbType = DbType.Int32;
                param.ParameterName = "RatioID";
                param.Value = ratioID;
                dbCmd.Parameters.Add(param);

                using (IDataReader dr = dbCmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        float ratioValue = Convert.ToSingle(dr["RatioValue"]);
                        int ratioOrder = Convert.ToInt32(dr["RatioOrder"]);
                        // RatioOrder is the key, so a repeated order for the same ratio makes
                        // Dictionary.Add throw ArgumentException.
                        orderingDictionary.Add(ratioOrder, ratioValue);
                    }
                }


                //Double check ordering just in case it got jammed up
                List<int> orderKeys = orderingDictionary.Keys.ToList();
                // For example, rows (order 2, 1.5) and (order 1, 0.5) give the list [0.5, 1.5];
                // the order numbers themselves are dropped and only their sequence is kept.
                orderKeys.Sort();

                foreach (int key in orderKeys)
                {
                    ratioValues.Add(orderingDictionary[key]);
                }
            }

            return ratioValues;
        }

        /// <summary>
        /// Builds an award for each StandardSizeRecAwards row that is marked as used, passing its
        /// name through Translate and placing its file path under imageBasePath.
        /// </summary>
        public static List<IStandardSizeRecommendationAward> LoadAwards(IDbConnection pplusConn, string imageBasePath, bool enableTranslator, Translator translator)
        {
            List<IStandardSizeRecommendationAward> awards = new List<IStandardSizeRecommendationAward>();

            // Only rows with IsUsed = 1 are returned; the query has no ORDER BY, so the award
            // order is whatever order the database returns.
            string commandText = "SELECT AwardName, FilePath, AwardType, AwardId FROM StandardSizeRecAwards WHERE IsUsed = 1";
            using (IDbCommand cmdSelect = pplusConn.CreateCommand())
            {
                cmdSelect.CommandText = commandText;
                using (IDataReader dr = cmdSelect.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        string awardName = dr["AwardName"].ToString();
                        string filePath = dr["FilePath"].ToString();
                        int awardType = Convert.ToInt32(dr["AwardType"]);
                        int awardId = Convert.ToInt32(dr["AwardId"]);

                        // Translation is keyed by the award table, the award ID as text, and the
                        // column name "AwardName".
                        awardName = Translate(awardName, TranslationTables.StandardSizeRecommendationAward, awardId.ToString(),"AwardName",enableTranslator, translator);

                        // The paths are joined by plain concatenation with no separator added:
                        // "img/" + "gold.png" gives "img/gold.png", but "img" + "gold.png" gives
                        // "imggold.png".
                        awards.Add(new StandardSizeRecommendationAward(awardName, imageBasePath + filePath, awardType));
                    }
                }
            }

            return awards;
        }

        /// <summary>
        /// Finds the WindowSetID whose five identifier columns match the window exactly; returns -1
        /// when no row matches.
        /// </summary>
        public static int GetWindowsetFromWindow(IDbConnection pplusConn, AWindow window)
        {
            int windowSetID = -1;
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT WindowSetID");
            sb.AppendLine("FROM WindowSets");

            // SeriesID must stay the first condition because it alone starts with WHERE, and each
            // condition after it starts with AND.
            if (window.SeriesID > 0)
            {
                sb.AppendLine("WHERE SeriesID = @SeriesID");
            }
            else
            {
                // An ID of zero or less is taken to mean "not set" and matches only rows where
                // that column is NULL, so a window with SeriesID 0 never matches a set that has a
                // series.
                sb.AppendLine("WHERE SeriesID IS NULL");
            }

            if (window.ProductTypeID > 0)
            {
                sb.AppendLine("AND ProductTypeID = @ProductTypeID");
            }
            else
            {
                sb.AppendLine("AND ProductTypeID IS NULL");
            }

            if (window.ShapeID > 0)
            {
                sb.AppendLine("AND ShapeID = @ShapeID");
            }
            else
            {
                sb.AppendLine("AND ShapeID IS NULL");
            }

            if (window.BaseProductTypeID > 0)
            {
                sb.AppendLine("AND BaseProductTypeID = @BaseProductTypeID");
            }
            else
            {
                sb.AppendLine("AND BaseProductTypeID IS NULL");
            }

            if (window.ProductConfigurationID > 0)
            {
                sb.AppendLine("AND ProductConfigurationID = @ProductConfigurationID");
            }
            else
            {
                sb.AppendLine("AND ProductConfigurationID IS NULL");
            }

            using (IDbCommand dbCmd = pplusConn.CreateCommand())
            {
                dbCmd.CommandText = sb.ToString();

                // Each parameter is added under the same > 0 test that wrote its placeholder
                // above, so the SQL and the parameter list stay in step; change both places
                // together.
                if(window.SeriesID > 0)
                {
                    IDbDataParameter param = dbCmd.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "SeriesID";
                    param.Value = window.SeriesID;
                    dbCmd.Parameters.Add(param);
                }

                if (window.ProductTypeID > 0)
                {
                    IDbDataParameter param = dbCmd.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "ProductTypeID";
                    param.Value = window.ProductTypeID;
                    dbCmd.Parameters.Add(param);
                }

                if (window.ShapeID > 0)
                {
                    IDbDataParameter param = dbCmd.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "ShapeID";
                    param.Value = window.ShapeID;
                    dbCmd.Parameters.Add(param);
                }

                if (window.BaseProductTypeID > 0)
                {
                    IDbDataParameter param = dbCmd.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "BaseProductTypeID";
                    param.Value = window.BaseProductTypeID;
                    dbCmd.Parameters.Add(param);
                }

                if (window.ProductConfigurationID > 0)
                {
                    IDbDataParameter param = dbCmd.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "ProductConfigurationID";
                    param.Value = window.ProductConfigurationID;
                    dbCmd.Parameters.Add(param);
                }

                using (IDataReader dr = dbCmd.ExecuteReader())
                {
                    // Only the first matching row is used when several window sets match.
                    if (dr.Read())
                    {
                        windowSetID = Convert.ToInt32(dr["WindowSetID"]);
                    }
                }
            }

            return windowSetID;
        }

        /// <summary>
        /// Returns the lowest StepSets ID as the default, or null when the table is empty.
        /// </summary>
        public static int? GetDefaultStepSetID(IDbConnection ppConn)
        {
            int? defaultStepSetId;
            // MIN over an empty table still returns one row holding NULL, which arrives as DBNull.
            string query = "SELECT MIN(StepSets.ID) FROM StepSets";

            using (IDbCommand dbCommand = ppConn.CreateCommand())
            {
                dbCommand.CommandText = query;

                var result = dbCommand.ExecuteScalar();
                // Both null and DBNull are checked, so no step sets, and no result at all, both
                // give null.
                if (result == null || result == DBNull.Value)
                {
                    defaultStepSetId = null;
                }
                else
                {
                    defaultStepSetId = Convert.ToInt32(result);
                }
            }

            return defaultStepSetId;
        }

        /// <summary>
        /// Lists step-set IDs and display names; returns an empty list for schema versions below
        /// PP_5_3_Schema, so callers cannot tell an old schema from a database with no step sets.
        /// </summary>
        public static NameIDList GetStepSetNames(IDbConnection pplusConn, DBSchemaVersions currentSchemaVersion)
        {
            var ret = new NameIDList();

            if (currentSchemaVersion >= DBSchemaVersions.PP_5_3_Schema)
            {
                using (IDbCommand cmd = pplusConn.CreateCommand())
                {
                    cmd.CommandText = "select ID, DisplayName from StepSets";
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // Reading by ordinal depends on the column order in the SELECT above:
                            // ID at 0, DisplayName at 1.
                            ret.Add(new NameID() { ID = dr.GetInt32(0), Name = dr.GetString(1) });
                        }
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Builds one step set with its steps and their questions from one flat joined query, with
        /// one row per step member; returns null when no set has this ID.
        /// </summary>
        internal static AvailableStepSetInformation GetStepSetInformation(
            int stepSetID, 
            IDbConnection ppConn, 
            int currentBrandID,
            bool enableTranslator,
            Translator translator)
        {
            AvailableStepSetInformation stepSetInfo = null;

            // The left joins keep a set that has no steps, as one row whose step columns are NULL,
            // and a step that has no members, as a row whose member columns are NULL.
            string sql = "SELECT StepSets.Displayname AS SetName, " +
                "Steps.ID AS StepID, Steps.DisplayName AS StepName, Steps.DisplayOrder AS StepDisplayOrder, StepMembers.DisplayOrder AS MemberDisplayOrder, StepMembers.QuestionID, Stepmembers.WrappingQuestionID, StepMembers.WindowDimensionID, StepMembers.WindowGroupDimensionID, StepMembers.WindowSetDimensionID, StepMembers.GrilleAppQuestionID, StepMembers.GrillePatternQuestionID, StepMembers.GrilleQuestionID, StepMembers.ExtensibleMullQuestionID, StepMembers.SpecialConfiguratorQuestionID, StepMembers.QuestionType " +
                "FROM ((StepSets LEFT JOIN Steps ON Steps.StepSetID = StepSets.ID) LEFT JOIN StepMembers ON StepMembers.StepID = Steps.ID) WHERE StepSets.ID = @stepSetID ";

            using (IDbCommand cmd = ppConn.CreateCommand())
            {
                cmd.CommandText = sql;
                IDbDataParameter param1 = cmd.CreateParameter();
                param1.DbType = DbType.Int32;
                param1.ParameterName = "stepSetID";
                param1.Value = stepSetID;
                cmd.Parameters.Add(param1);
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        // The first row creates the result and sets the ID, brand and name, which
                        // are the same on every row of the set.
                        if (stepSetInfo == null)
                        {
                            stepSetInfo = new AvailableStepSetInformation();
                            stepSetInfo.ID = stepSetID;
                            stepSetInfo.BrandID = currentBrandID;

                            if (string.IsNullOrWhiteSpace(stepSetInfo.DisplayName) && dr["SetName"] != DBNull.Value)
                            {
                                stepSetInfo.DisplayName = dr["SetName"].ToString();
                            }

                            // A NULL StepID on the first row can only come from a set that has no
                            // steps, which yields just that one row, so the loop stops and the set
                            // is returned with no steps.
                            if (dr["StepID"] == DBNull.Value)
                            {
                                break;
                            }
                        }

                        int stepID = Convert.ToInt32(dr["StepID"]);
                        AvailableStepInformation availableStepInfo;
                        // Steps repeat on every member row, so each step is created and translated
                        // only the first time its ID appears.
                        if (!stepSetInfo.Steps.TryGetValue(stepID, out availableStepInfo))
                        {
                            var displayName = dr["StepName"].ToString();
                            // The step name is translated under the Step table, keyed by the step
                            // ID and the "DisplayName" column.
                            displayName = Translate(displayName, TranslationTables.Step, stepID.ToString(), "DisplayName", enableTranslator, translator);

                            availableStepInfo = new AvailableStepInformation(stepID, displayName);
                            if (dr["StepDisplayOrder"] != DBNull.Value)
                            {
                                availableStepInfo.DisplayOrder = Convert.ToInt32(dr["StepDisplayOrder"]);
                            }

                            stepSetInfo.Steps.Add(stepID, availableStepInfo);
                        }

                        string questionID = string.Empty;
                        AvailableStepQuestionTypes questionType = AvailableStepQuestionTypes.UnknownQuestion;
                        // A NULL QuestionType, as on a step that has no members, leaves
                        // UnknownQuestion, so no question is added for that row.
                        if (dr["QuestionType"] != DBNull.Value)
                        {
                            questionType = (AvailableStepQuestionTypes)Convert.ToInt16(dr["QuestionType"]);
                        }

                        // The question type picks which StepMembers ID column holds the question's
                        // ID; the ID is kept as text, whatever the column's type.
                        switch (questionType)
                        {
                            case AvailableStepQuestionTypes.UnknownQuestion:
                                break;
                            case AvailableStepQuestionTypes.WithinWindowQuestion:
                                if (dr["QuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["QuestionID"].ToString();
                                }

                                break;
                            case AvailableStepQuestionTypes.WrappingQuestion:
                                if (dr["WrappingQuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["WrappingQuestionID"].ToString();
                                }

                                break;
                            case AvailableStepQuestionTypes.WindowDimension:
                                if (dr["WindowDimensionID"] != DBNull.Value)
                                {
                                    questionID = dr["WindowDimensionID"].ToString();
                                }

                                break;
                            case AvailableStepQuestionTypes.WindowGroupDimension:
                                if (dr["WindowGroupDimensionID"] != DBNull.Value)
                                {
                                    questionID = dr["WindowGroupDimensionID"].ToString();
                                }

                                break;
                            case AvailableStepQuestionTypes.WindowSetDimension:
                                if (dr["WindowSetDimensionID"] != DBNull.Value)
                                {
                                    questionID = dr["WindowSetDimensionID"].ToString();
                                }

                                break;
                            case AvailableStepQuestionTypes.GrilleQuestion:
                                if(dr["GrilleQuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["GrilleQuestionID"].ToString();
                                }
                                break;
                            case AvailableStepQuestionTypes.GrillePatternQuestion:
                                if(dr["GrillePatternQuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["GrillePatternQuestionID"].ToString();
                                }
                                break;
                            case AvailableStepQuestionTypes.GrilleAppQuestion:
                                if(dr["GrilleAppQuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["GrilleAppQuestionID"].ToString();
                                }
                                break;
                            case AvailableStepQuestionTypes.ExtensibleMullQuestion:
                                if(dr["ExtensibleMullQuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["ExtensibleMullQuestionID"].ToString();
                                }
                                break;
                            // These three configurator types all take their ID from
                            // SpecialConfiguratorQuestionID.
                            case AvailableStepQuestionTypes.ProductTypeSelection:
                            case AvailableStepQuestionTypes.BaseProductConfiguration:
                            case AvailableStepQuestionTypes.ProductConfiguration:
                                if (dr["SpecialConfiguratorQuestionID"] != DBNull.Value)
                                {
                                    questionID = dr["SpecialConfiguratorQuestionID"].ToString();
                                }
                                break;
                        }

                        // Rows with an unknown type, or a NULL in the chosen column, still
                        // register the step but add no question to it.
                        if (!string.IsNullOrWhiteSpace(questionID))
                        {
                            int memberDisplayOrder = 0;
                            // A missing member display order defaults to 0.
                            if (dr["MemberDisplayOrder"] != DBNull.Value)
                            {
                                memberDisplayOrder = Convert.ToInt32(dr["MemberDisplayOrder"]);
                            }

                            // The question is attached by step ID, so the step must already be in
                            // Steps, which the lookup above makes sure of.
                            stepSetInfo.AddQuestionToStep(new AvailableStepQuestion(questionID, questionType, displayOrder: memberDisplayOrder), stepID);
                        }
                    }
                }
            }

            // Null only when the query returned no rows, that is, when no step set has stepSetID.
            return stepSetInfo;
        }
    }
}
