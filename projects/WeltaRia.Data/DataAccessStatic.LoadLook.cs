/*
 * Reads looks, base looks, ratios, awards, window sets and step sets through whatever
 * IDbConnection the caller supplies, using parameterized commands. LoadLook finds the look mapped
 * to a layout answer, then calls LoadBaseLooks and LoadRatios. Each base look loads its own ratios
 * through LoadRatios, and each ratio loads its ordered values through LoadRatioValues, so the look
 * is built from the bottom up. Every method reads all rows and closes its reader before starting
 * child queries, so only one reader is open on the connection at a time. The remaining methods are
 * lookups: awards with translated titles, a window set matched on five ids, the default step set,
 * step set names, and one step set grouped by step.
 */
using WeltaRia;
using WeltaRia.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.Linq;
using System.Text;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Loads the look linked to a layout answer, together with its base looks and ratios.
        /// </summary>		
        /// <param name="layoutAnswerID">The layout answer whose look is loaded.</param>
        /// <param name="ppConn">Necessary order to establish the correct ParadigmPlus database connection</param>
        public static ALook<ABaseLook, IStandardSizeRecommendation, IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection> LoadLook(Guid layoutAnswerID, IDbConnection ppConn, AVSALibrary libraryObject)
        {
            // -1 marks "no look found". The checks further down use it to skip the child loads and
            // to return null.
            var lookId = -1;
            var configuration = LookConfigurations.Invalid;
            // The four bounds stay null when their column is DBNull, so the look gets null rather
            // than zero for an unset bound.
            float? minWidth = null;
            float? maxWidth = null;
            float? minHeight = null;
            float? maxHeight = null;
            List<ABaseLook> baseLooks = null;
            List<Ratio> possibleRatios = null;

            var stringBuilder = new StringBuilder();
            stringBuilder.AppendLine("SELECT L.LookID, L.LookConfiguration, L.MinWidth, L.MaxWidth, L.MinHeight, L.MaxHeight");
            stringBuilder.AppendLine("FROM Looks L");
            stringBuilder.AppendLine("INNER JOIN WSLayoutAnswersToLooks WSLATL ON L.LookID = WSLATL.LookID");
            stringBuilder.AppendLine("WHERE WSLATL.LayoutAnswerID = @LayoutAnswerID");

            using (var ppCommand = ppConn.CreateCommand())
            {
                ppCommand.CommandText = stringBuilder.ToString();

                var layoutAnswerIdParameter = ppCommand.CreateParameter();
                layoutAnswerIdParameter.DbType = DbType.Guid;
                layoutAnswerIdParameter.ParameterName = "LayoutAnswerID";
                layoutAnswerIdParameter.Value = layoutAnswerID;
                ppCommand.Parameters.Add(layoutAnswerIdParameter);

                using (var ppReader = ppCommand.ExecuteReader())
                {
                    // Only the first row is read. If several looks are mapped to the same answer,
                    // the others are ignored. With no row, lookId stays -1.
                    if (ppReader.Read())
                    {
                        lookId = Convert.ToInt32(ppReader["LookID"]);
                        // The stored integer is cast straight to the enum. A value with no
                        // matching member gives an undefined enum value rather than an exception.
                        configuration = (LookConfigurations)Convert.ToInt32(ppReader["LookConfiguration"]);

                        if (ppReader["MinWidth"] != DBNull.Value)
                        {
                            minWidth = Convert.ToSingle(ppReader["MinWidth"]);
                        }

                        if (ppReader["MaxWidth"] != DBNull.Value)
                        {
                            maxWidth = Convert.ToSingle(ppReader["MaxWidth"]);
                        }

                        if (ppReader["MinHeight"] != DBNull.Value)
                        {
                            minHeight = Convert.ToSingle(ppReader["MinHeight"]);
                        }

                        if (ppReader["MaxHeight"] != DBNull.Value)
                        {
                            maxHeight = Convert.ToSingle(ppReader["MaxHeight"]);
                        }
                    }
                }

                // This runs after the reader's using block has closed it, so LoadBaseLooks and
                // LoadRatios can run their own commands on the same connection. Passing false
                // makes LoadRatios use the look-to-ratio link table.
                if (lookId != -1)
                {
                    baseLooks = LoadBaseLooks(lookId, ppConn, libraryObject);
                    possibleRatios = LoadRatios(lookId, false, ppConn);
                }
            }

            if (lookId != -1)
            {
                var parameters = new ConstructLookParameters
                {
                    LookId = lookId,
                    Configuration = configuration,
                    MinWidth = minWidth,
                    MaxWidth = maxWidth,
                    MinHeight = minHeight,

                    MaxHeight = maxHeight,
                    BaseLooks = baseLooks,
                    PossibleRatios = possibleRatios
                };

                // The library object can supply its own look type. A null library, or a library
                // that returns null, falls back to the default Look built from the same
                // parameters.
                var vsaEntityLook = libraryObject != null ? libraryObject.ConstructLook(parameters) : null;
                if (vsaEntityLook == null)
                {
                    vsaEntityLook = new Look(parameters);
                }

                return vsaEntityLook;
            }

            // Reached only when no look is mapped to the layout answer.
            return null;
        }

        /// <summary>
        /// Returns the base looks linked to a look, sorted by their BaseLookNumber. Returns an
        /// empty list when no rows match. Each base look triggers one more ratio query.
        /// </summary>
        private static List<ABaseLook> LoadBaseLooks(int lookID, IDbConnection ppConn, AVSALibrary libraryObject)
        {
            var baseLooks = new List<ABaseLook>();

            var stringBuilder = new StringBuilder();
            stringBuilder.AppendLine("SELECT BL.BaseLookID, BL.Name, BL.NumberWindows, BL.NumberDivisions, BL.LookConfiguration, LTBL.BaseLookNumber");
            stringBuilder.AppendLine("FROM BaseLooks BL");
            stringBuilder.AppendLine("INNER JOIN LooksToBaseLooks LTBL ON BL.BaseLookID = LTBL.BaseLookID");
            stringBuilder.AppendLine("WHERE LTBL.LookID = @LookID");

            using (var ppCommand = ppConn.CreateCommand())
            {
                ppCommand.CommandText = stringBuilder.ToString();

                var lookIdParameter = ppCommand.CreateParameter();
                lookIdParameter.DbType = DbType.Int32;
                lookIdParameter.ParameterName = "LookID";
                lookIdParameter.Value = lookID;
                ppCommand.Parameters.Add(lookIdParameter);

                // Parallel lists: index i in every list holds values from the same row. The reader
                // is drained into them first so it is closed before the per-row ratio queries in
                // the loop below.
                var baseLookIds = new List<int>();
                var baseLookNames = new List<string>();
                var numberWindows = new List<int>();
                var numberDivisions = new List<int>();
                var configurations = new List<LookConfigurations>();
                var baseLookNumbers = new List<int>();
                using (var ppReader = ppCommand.ExecuteReader())
                {
                    while (ppReader.Read())
                    {
                        baseLookIds.Add(Convert.ToInt32(ppReader["BaseLookID"]));
                        baseLookNames.Add(ppReader["Name"].ToString());
                        numberWindows.Add(Convert.ToInt32(ppReader["NumberWindows"]));
                        numberDivisions.Add(Convert.ToInt32(ppReader["NumberDivisions"]));
                        configurations.Add((LookConfigurations)Convert.ToInt32(ppReader["LookConfiguration"]));

                        baseLookNumbers.Add(Convert.ToInt32(ppReader["BaseLookNumber"]));
                    }
                }

                var baseLooksByNumber = new Dictionary<int, ABaseLook>();
                for (var i = 0; i < baseLookIds.Count; i++)
                {
                    // Passing true makes LoadRatios join BaseLookToRatios, so the id here is
                    // matched as a base look id.
                    var possibleRatios = LoadRatios(baseLookIds[i], true, ppConn);

                    var parameters = new ConstructBaseLookParameters
                    {
                        BaseLookId = baseLookIds[i],
                        UnitCount = numberWindows[i],
                        Name = baseLookNames[i],
                        Configuration = configurations[i],
                        PossibleRatios = possibleRatios
                    };

                    // Same fallback as in LoadLook: when the library is null or returns null, the
                    // default BaseLook is used.
                    var baseLook = libraryObject != null ? libraryObject.ConstructBaseLook(parameters) : null;
                    if (baseLook == null)
                    {
                        baseLook = new BaseLook(parameters);
                    }

                    // The BaseLookNumber is the key, so two rows with the same number for one look
                    // make Dictionary.Add throw ArgumentException.
                    baseLooksByNumber.Add(baseLookNumbers[i], baseLook);
                }

                // Put the Base Looks in the proper order.

                var baseLookOrders = baseLooksByNumber.Keys.ToList();
                // Sorting the keys fixes the output order regardless of row order. For example,
                // rows numbered 3, 1, 2 come out as base looks 1, 2, 3.
                baseLookOrders.Sort();
                foreach (var order in baseLookOrders)
                {
                    baseLooks.Add(baseLooksByNumber[order]);
                }
            }

            return baseLooks;
        }

        /// <summary>
        /// Loads the ratios for a look, or for a base look when isBaseLook is true. The same lookID
        /// value is then matched against a different link table.
        /// </summary>
        private static List<Ratio> LoadRatios(int lookID, bool isBaseLook, IDbConnection ppConn)
        {
            var ratios = new List<Ratio>();

            var stringBuilder = new StringBuilder();
            // The inner join to WSDimensionAnswersToRatios drops ratios that have no
            // dimension-answer row. A ratio with several such rows produces one Ratio per row.
            stringBuilder.AppendLine("SELECT R.RatioID, R.Name as RatioName, R.RatioConfiguration, R.RatioTypeID, WSDATR.DimensionID, WSDATR.AnswerID");
            stringBuilder.AppendLine("FROM Ratios R");
            stringBuilder.AppendLine("INNER JOIN WSDimensionAnswersToRatios WSDATR ON R.RatioID = WSDATR.RatioID");
            if (isBaseLook)
            {
                // Only the link table and its id column change between the two branches. The
                // parameter name @LookID is shared, so the binding code below serves both.
                stringBuilder.AppendLine("INNER JOIN BaseLookToRatios BLTR ON R.RatioID = BLTR.RatioID");
                stringBuilder.AppendLine("WHERE BLTR.BaseLookID = @LookID");
            }
            else
            {
                stringBuilder.AppendLine("INNER JOIN LooksToRatios LTR ON R.RatioID = LTR.RatioID");
                stringBuilder.AppendLine("WHERE LTR.LookID = @LookID");
            }

            var ratioIds = new List<int>();
            var ratioNames = new List<string>();
            var configurations = new List<LookConfigurations>();
            var ratioTypes = new List<RatioTypes>();
            var dimensionIds = new List<Guid>();
            var answerIds = new List<Guid>();

            using (var ppCommand = ppConn.CreateCommand())
            {
                ppCommand.CommandText = stringBuilder.ToString();

                var lookIdParameter = ppCommand.CreateParameter();
                lookIdParameter.DbType = DbType.Int32;
                lookIdParameter.ParameterName = "LookID";
                lookIdParameter.Value = lookID;
                ppCommand.Parameters.Add(lookIdParameter);

                using (var ppReader = ppCommand.ExecuteReader())
                {
                    while (ppReader.Read())
                    {
                        ratioIds.Add(Convert.ToInt32(ppReader["RatioID"]));
                        ratioNames.Add(ppReader["RatioName"].ToString());
                        ratioTypes.Add((RatioTypes)Convert.ToInt32(ppReader["RatioTypeID"]));
                        configurations.Add((LookConfigurations)Convert.ToInt32(ppReader["RatioConfiguration"]));
                        // Both Guid columns are rebuilt from their string form, so each row must
                        // hold a parsable GUID. An empty value makes the Guid constructor throw
                        // FormatException.
                        dimensionIds.Add(new Guid(ppReader["DimensionID"].ToString()));
                        answerIds.Add(new Guid(ppReader["AnswerID"].ToString()));
                    }
                }

                for (var i = 0; i < ratioIds.Count; i++)
                {
                    // One extra query runs per ratio row, after the ratio reader has been closed
                    // above.
                    var values = LoadRatioValues(ratioIds[i], ppConn);
                    ratios.Add(new Ratio(ratioIds[i], ratioNames[i], configurations[i], answerIds[i], ratioTypes[i], values));
                }
            }

            return ratios;
        }

        /// <summary>
        /// Returns a ratio's values as floats in ascending RatioOrder. Returns an empty list when
        /// the ratio has no values.
        /// </summary>
        private static List<float> LoadRatioValues(int ratioID, IDbConnection ppConn)
        {
            var list = new List<float>();
            var ratioValues = new Dictionary<int, float>();	  //The Int is the value of RatioOrder.  It is the key primarily so that the values are sorted appropriately later.

            var stringBuilder = new StringBuilder();
            stringBuilder.AppendLine("SELECT RV.RatioValue, RV.RatioOrder");
            stringBuilder.AppendLine("FROM RatioValues RV");
            stringBuilder.AppendLine("WHERE RV.RatioID = @RatioID");

            using (var ppCommand = ppConn.CreateCommand())
            {
                ppCommand.CommandText = stringBuilder.ToString();

                var ratioIdParameter = ppCommand.CreateParameter();
                ratioIdParameter.DbType = DbType.Int32;
                ratioIdParameter.ParameterName = "RatioID";
                ratioIdParameter.Value = ratioID;
                ppCommand.Parameters.Add(ratioIdParameter);

                using (var ppReader = ppCommand.ExecuteReader())
                {
                    while (ppReader.Read())
                    {
                        var value = Convert.ToSingle(ppReader["RatioValue"]);
                        var order = Convert.ToInt32(ppReader["RatioOrder"]);
                        // RatioOrder is the key, so a duplicate order within one ratio makes
                        // Dictionary.Add throw ArgumentException.
                        ratioValues.Add(order, value);
                    }
                }

                // Put the ratio values in the proper order.

                var ratioValueOrders = ratioValues.Keys.ToList();
                // For example, rows (order 2, value 1.5) and (order 0, value 0.75) give the list
                // [0.75, 1.5]. Gaps in the order numbers are simply skipped.
                ratioValueOrders.Sort();
                foreach (var order in ratioValueOrders)
                {
                    list.Add(ratioValues[order]);
                }
            }

            return list;
        }

        /// <summary>
        /// Builds one award per StandardSizeRecAwards row with IsUsed = 1, in the order the
        /// database returns them. The award name goes through Translate, and the image path is
        /// prefixed with imageBasePath.
        /// </summary>
        public static List<IStandardSizeRecommendationAward> LoadAwards(IDbConnection pplusConn, string imageBasePath, bool enableTranslator, Translator translator)
        {
            var awardList = new List<IStandardSizeRecommendationAward>();
            var awardsQuery = "SELECT AwardName, FilePath, AwardType, AwardId FROM StandardSizeRecAwards WHERE IsUsed = 1";

            using (var ppCommand = pplusConn.CreateCommand())
            {
                ppCommand.CommandText = awardsQuery;
                using (var ppReader = ppCommand.ExecuteReader())
                {
                    while (ppReader.Read())
                    {
                        var awardTitle = ppReader["AwardName"].ToString();
                        var awardFullFileURL = ppReader["FilePath"].ToString();
                        var awardType = Convert.ToInt32(ppReader["AwardType"]); //0 is Preferred SSR, 1 is Optimal SSR(They don't use it), 2 is Alternate SSR.
                        var awardId = Convert.ToInt32(ppReader["AwardId"]);
                        // The translation is looked up by award table, the award id as a string,
                        // and the AwardName column. The untranslated name is passed in as the
                        // starting value.
                        awardTitle = Translate(awardTitle, TranslationTables.StandardSizeRecAwards, awardId.ToString(), "AwardName", enableTranslator, translator);
                        // The path is joined by plain string concatenation, so imageBasePath must
                        // carry any trailing separator. For example, "img/" + "a.png" gives
                        // "img/a.png".
                        awardList.Add(new StandardSizeRecommendationAward(awardTitle, imageBasePath + awardFullFileURL, awardType));
                    }
                }
            }

            return awardList;
        }

        /// <summary>
        /// Finds the window set whose five ids match the window's. Any id of zero or less is
        /// treated as "no value" and must be NULL in the table. Returns -1 when nothing matches.
        /// </summary>
        public static int GetWindowsetFromWindow(IDbConnection pplusConn, AWindow window)
        {
            var windowSetID = -1;

            var stringBuilder = new StringBuilder();
            stringBuilder.AppendLine("SELECT WindowSetID");
            stringBuilder.AppendLine("FROM WindowSets");
            // Each id produces either an equality test or an IS NULL test, because "= NULL" never
            // matches in SQL. For example, SeriesID 0 and ProductTypeID 7 give "WHERE SeriesID IS
            // NULL AND ProductTypeID = @ProductTypeID ...".
            if (window.SeriesID > 0)
            {
                stringBuilder.AppendLine("WHERE SeriesID = @SeriesID");
            }
            else
            {
                stringBuilder.AppendLine("WHERE SeriesID IS NULL");
            }
            if (window.ProductTypeID > 0)
            {
                stringBuilder.AppendLine("AND ProductTypeID = @ProductTypeID");
            }
            else
            {
                stringBuilder.AppendLine("AND ProductTypeID IS NULL");
            }
            if (window.ShapeID > 0)
            {
                stringBuilder.AppendLine("AND ShapeID = @ShapeID");
            }
            else
            {
                stringBuilder.AppendLine("AND ShapeID IS NULL");
            }
            if (window.BaseProductTypeID > 0)
            {
                stringBuilder.AppendLine("AND BaseProductTypeID = @BaseProductTypeID");
            }
            else
            {
                stringBuilder.AppendLine("AND BaseProductTypeID IS NULL");
            }
            if (window.ProductConfigurationID > 0)
            {
                stringBuilder.AppendLine("AND ProductConfigurationID = @ProductConfigurationID");
            }
            else
            {
                stringBuilder.AppendLine("AND ProductConfigurationID IS NULL");
            }

            using (var ppCommand = pplusConn.CreateCommand())
            {
                ppCommand.CommandText = stringBuilder.ToString();

                // Parameters are added under exactly the same "> 0" conditions used to build the
                // text above, so every placeholder in the query has a value. Changing one side
                // without the other leaves a placeholder unbound.
                if (window.SeriesID > 0)
                {
                    var seriesIdParameter = ppCommand.CreateParameter();
                    seriesIdParameter.DbType = DbType.Int32;
                    seriesIdParameter.ParameterName = "SeriesID";
                    seriesIdParameter.Value = window.SeriesID;
                    ppCommand.Parameters.Add(seriesIdParameter);
                }

                if (window.ProductTypeID > 0)
                {
                    var productTypeIdParameter = ppCommand.CreateParameter();
                    productTypeIdParameter.DbType = DbType.Int32;
                    productTypeIdParameter.ParameterName = "ProductTypeID";
                    productTypeIdParameter.Value = window.ProductTypeID;
                    ppCommand.Parameters.Add(productTypeIdParameter);
                }

                if (window.ShapeID > 0)
                {
                    var shapleIdParameter = ppCommand.CreateParameter();
                    shapleIdParameter.DbType = DbType.Int32;
                    shapleIdParameter.ParameterName = "ShapeID";
                    shapleIdParameter.Value = window.ShapeID;
                    ppCommand.Parameters.Add(shapleIdParameter);
                }

                if (window.BaseProductTypeID > 0)
                {
                    var baseProductTypeIdParameter = ppCommand.CreateParameter();
                    baseProductTypeIdParameter.DbType = DbType.Int32;
                    baseProductTypeIdParameter.ParameterName = "BaseProductTypeID";
                    baseProductTypeIdParameter.Value = window.BaseProductTypeID;
                    ppCommand.Parameters.Add(baseProductTypeIdParameter);
                }

                if (window.ProductConfigurationID > 0)
                {
                    var productConfigurationIdParameter = ppCommand.CreateParameter();
                    productConfigurationIdParameter.DbType = DbType.Int32;
                    productConfigurationIdParameter.ParameterName = "ProductConfigurationID";
                    productConfigurationIdParameter.Value = window.ProductConfigurationID;
                    ppCommand.Parameters.Add(productConfigurationIdParameter);
                }

                using (var ppReader = ppCommand.ExecuteReader())
                {
                    // Only the first row is taken. The query has no ORDER BY, so if several window
                    // sets match, the database decides which one is returned.
                    if (ppReader.Read())
                    {
                        windowSetID = Convert.ToInt32(ppReader["WindowSetID"]);
                    }
                }
            }

            return windowSetID;
        }


        /// <summary>
        /// Returns the lowest step set ID, or null when the table is empty.
        /// </summary>
        public static int? GetDefaultStepSetID(IDbConnection ppConn)
        {
            int? stepSetID;
            using (var command = ppConn.CreateCommand())
            {
                command.CommandText = "SELECT MIN(StepSets.ID) FROM StepSets";
                var raw = command.ExecuteScalar();
                // MIN over an empty table returns one row holding NULL, which arrives here as
                // DBNull. The null check also covers a provider that returns no value at all.
                if (raw == null || raw == DBNull.Value)
                {
                    stepSetID = null;
                }
                else
                {
                    stepSetID = Convert.ToInt32(raw);
                }
            }
            return stepSetID;

        }

        public static CommonLibrary.NameValue.NameIDList GetStepSetNames(IDbConnection pplusConn, DBSchemaVersions currentSchemaVersion)
        {
            var stepSetsInfo = new CommonLibrary.NameValue.NameIDList();

            // On schemas older than Version92, an empty list is returned and no query is sent.
            if (currentSchemaVersion >= DBSchemaVersions.Version92)
            {
                using (var ppCommand = pplusConn.CreateCommand())
                {
                    ppCommand.CommandText = "select ID, DisplayName from StepSets";
                    using (var ppReader = ppCommand.ExecuteReader())
                    {
                        while (ppReader.Read())
                        {
                            // Columns are read by position, so ID must stay first and DisplayName
                            // second in the select list.
                            stepSetsInfo.Add(new CommonLibrary.NameValue.NameID
                            {
                                ID = ppReader.GetInt32(0),
                                Name = ppReader.GetString(1)
                            });
                        }
                    }
                }
            }

            return stepSetsInfo;
        }

        /// <summary>
        /// Loads one step set together with its steps and each step's questions. Returns null when
        /// no StepSets row has the given id. One row comes back per step member, so steps repeat
        /// across rows.
        /// </summary>
        internal static AvailableStepSetInformation GetStepSetInformation(int stepSetID, IDbConnection ppConn, int currentBrandID, bool enableTranslator, Translator translator)
        {
            AvailableStepSetInformation stepSet = null;
            // The left joins keep the set when it has no steps, and keep a step when it has no
            // members. In those cases the missing columns come back as NULL.
            var stepsQuery = "SELECT " +
                "StepSets.Displayname AS SetName, " +
                "Steps.ID AS StepID, Steps.DisplayName AS StepName, Steps.DisplayOrder AS StepDisplayOrder, " +
                "StepMembers.DisplayOrder AS MemberDisplayOrder, " +
                "StepMembers.QuestionID, " +                     //legacy step member
                "Stepmembers.WrappingQuestionID, " +
                "StepMembers.WindowDimensionID, " +              //window related steps
                "StepMembers.WindowGroupDimensionID, " +
                "StepMembers.WindowSetDimensionID, " +
                "StepMembers.GrilleAppQuestionID, " +            //grille based steps
                "StepMembers.GrillePatternQuestionID, " +
                "StepMembers.GrilleQuestionID, " +
                "StepMembers.ExtensibleMullQuestionID, " +
                "StepMembers.SpecialConfiguratorQuestionID, " +
                "StepMembers.QuestionType " +
            "FROM " +
                "((StepSets LEFT JOIN Steps ON Steps.StepSetID = StepSets.ID) " +
                "LEFT JOIN StepMembers ON StepMembers.StepID = Steps.ID) " +
            "WHERE " +
                "StepSets.ID = @stepSetID ";
            using (var ppCommand = ppConn.CreateCommand())
            {
                ppCommand.CommandText = stepsQuery;
                var stepSetIdParameter = ppCommand.CreateParameter();
                stepSetIdParameter.DbType = System.Data.DbType.Int32;
                stepSetIdParameter.ParameterName = "stepSetID";
                stepSetIdParameter.Value = stepSetID;
                ppCommand.Parameters.Add(stepSetIdParameter);
                using (var ppReader = ppCommand.ExecuteReader())
                {
                    while (ppReader.Read())
                    {
                        // The first row creates the set and fills its display name. Later rows
                        // only add steps and questions.
                        if (stepSet == null)
                        {
                            stepSet = new AvailableStepSetInformation();
                            stepSet.ID = stepSetID;
                            stepSet.BrandID = currentBrandID;
                            if (string.IsNullOrWhiteSpace(stepSet.DisplayName) && ppReader["SetName"] != DBNull.Value)
                            {
                                stepSet.DisplayName = ppReader["SetName"].ToString();
                            }
                            // A NULL StepID on the first row means the left join found no steps.
                            // Reading stops, and the method returns a set with no steps.
                            if (ppReader["StepID"] == DBNull.Value) break;
                        }
                        var stepID = Convert.ToInt32(ppReader["StepID"]);
                        AvailableStepInformation step;
                        // Because a step repeats on every row for its members, only the first row
                        // for each step creates it and translates its name. Later rows only add
                        // questions to it.
                        if (!stepSet.Steps.TryGetValue(stepID, out step))
                        {
                            var stepName = ppReader["StepName"].ToString();
                            stepName = Translate(stepName, TranslationTables.AvailableSteps, stepID.ToString(),
                              "DisplayName", enableTranslator, translator);
                            step = new AvailableStepInformation(stepID, stepName);
                            if (ppReader["StepDisplayOrder"] != DBNull.Value) step.DisplayOrder = Convert.ToInt32(ppReader["StepDisplayOrder"]);
                            stepSet.Steps.Add(stepID, step);
                        }
                        var questionID = string.Empty;
                        // A NULL QuestionType is treated as a legacy member, which reads the
                        // QuestionID column.
                        var stepQuestionType = AvailableStepQuestionTypes.LegacyMemberQuestion;
                        if (ppReader["QuestionType"] != DBNull.Value) stepQuestionType = (AvailableStepQuestionTypes)Convert.ToInt16(ppReader["QuestionType"]);
                        // Each question type reads its id from its own column. A type that is not
                        // listed, or a NULL in the chosen column, leaves questionID empty.
                        switch (stepQuestionType)
                        {
                            case AvailableStepQuestionTypes.Mull:
                                if (ppReader["ExtensibleMullQuestionID"] != DBNull.Value) questionID = ppReader["ExtensibleMullQuestionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.GraphicalGrille:
                                if (ppReader["GrilleAppQuestionID"] != DBNull.Value) questionID = ppReader["GrilleAppQuestionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.GraphicalGrillePattern:
                                if (ppReader["GrillePatternQuestionID"] != DBNull.Value) questionID = ppReader["GrillePatternQuestionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.GraphicalGrilleWindow:
                                if (ppReader["GrilleQuestionID"] != DBNull.Value) questionID = ppReader["GrilleQuestionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.SpecialConfigurator:
                            case AvailableStepQuestionTypes.SpecialConfiguratorPassage:
                            case AvailableStepQuestionTypes.SpecialConfiguratorWindow:
                                if (ppReader["SpecialConfiguratorQuestionID"] != DBNull.Value) questionID = ppReader["SpecialConfiguratorQuestionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.WindowDimension:
                                if (ppReader["WindowDimensionID"] != DBNull.Value) questionID = ppReader["WindowDimensionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.WindowGroupDimension:
                                if (ppReader["WindowGroupDimensionID"] != DBNull.Value) questionID = ppReader["WindowGroupDimensionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.LegacyMemberQuestion:
                                if (ppReader["QuestionID"] != DBNull.Value) questionID = ppReader["QuestionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.WindowSetDimension:
                                if (ppReader["WindowSetDimensionID"] != DBNull.Value) questionID = ppReader["WindowSetDimensionID"].ToString();
                                break;
                            case AvailableStepQuestionTypes.WrappingDimension:
                                if (ppReader["WrappingQuestionID"] != DBNull.Value) questionID = ppReader["WrappingQuestionID"].ToString();
                                break;
                        }
                        // An empty id adds no question, so a step with no members is still kept
                        // but holds no questions. A NULL MemberDisplayOrder defaults to 0.
                        if (!string.IsNullOrWhiteSpace(questionID))
                        {
                            var memberDisplayOrder = 0;
                            if (ppReader["MemberDisplayOrder"] != DBNull.Value) memberDisplayOrder = Convert.ToInt32(ppReader["MemberDisplayOrder"]);
                            // The step was already added to Steps above, so the stepID passed here
                            // always refers to an existing step.
                            stepSet.AddQuestionToStep(new AvailableStepQuestion(questionID, stepQuestionType, null, memberDisplayOrder), stepID);
                        }
                    }
                }
            }
            return stepSet;
        }
    }
}
