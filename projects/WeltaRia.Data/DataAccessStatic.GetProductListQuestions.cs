/*
 * Reads product-list data from the database into in-memory objects: keyword-to-tile mappings,
 * translated keyword lists, questions with their answers, tiles with their window sets, and the
 * record IDs that product filters hide for a given client, user and context. Several lookups put
 * their query inside a lambda passed to RunCachedLookup together with a cache type and a string
 * key built from the inputs. GetProductListQuestions must run before
 * GetProductListTileAnswerMappings, because it creates the Answers and MatchingTileIds lists that
 * the latter appends to. The two tile loaders share BuildProductListTileCommand and
 * GetProductListTileFromReader, which depend on one fixed nine-column order. Filter lookups chain
 * from GetRecordsHiddenByProductFilters through GetMatchingProductFilters and its implementation
 * down to DoesProductFilterMatch.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;
using ZALDETIA.User;
using FENMERO.ParadigmSqlRetry;

namespace WeltaRia.Data
{
    /// <summary>
    /// Stateless pure functions that take in the state they need and operate on it. These are intended to
    /// assist with unit testing of specific features without unit testing the entire DAAD instance.
    /// </summary>
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Gets a mapping of each Product List Keyword ID to the Product List Tile IDs tagged with it
        /// </summary>
        /// <param name="productListId">ID of the Product List to get</param>
        /// <param name="conn">Pre-loaded pplus database connection</param>
        /// <param name="localDataProviderType">DataProvider hints to use if not null</param>
        /// <param name="schemaVersion">The pplus db schema version</param>
        /// <param name="cache">FENMEROObjectCache to use for retrieving/caching this value</param>
        /// <param name="cacheSettings">DataAccessCacheTimeToLiveSettings to use for this method</param>
        /// <returns>Dictionary where each Product List Keyword ID maps to a number of Product List
        /// Tile IDs</returns>
        private static Dictionary<int, List<int>> GetProductListTilesKeywordMapping(int productListId,
            OnDemandConnection conn, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Schemas older than PredecessorLinkingAddedToDb_v108 return an empty dictionary
            // without touching the connection or the cache.
            if (schemaVersion < DBSchemaVersions.PredecessorLinkingAddedToDb_v108)
            {
                return new Dictionary<int, List<int>>();
            }

            // The key holds only the list ID, for example "TilesPerId" and 42 joined by
            // KeySeparator, so every caller asking for list 42 shares one entry under the
            // ProductListKeywords cache type.
            string cacheKey = String.Join(KeySeparator, "TilesPerId", productListId);

            // The query runs only inside this lambda, and the lambda is handed to RunCachedLookup
            // with the cache type and key.
            return RunCachedLookup(cache, cacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.ProductListKeywords, cacheKey,
                () =>
                {
                    // A list with no tagged tiles yields an empty dictionary, not null.
                    var keywordMapping = new Dictionary<int, List<int>>();

                    using (IDbCommand command = conn.Connection.CreateCommand())
                    {
                        // The parameter is added before the text is built; the order does not
                        // matter because it is bound by name.
                        DBFactory.AddParameterInt32(command, "@ProductListID", productListId);

                        StringBuilder commandText = new StringBuilder();

                        // AppendWithNoLock is applied after each table name and receives the
                        // provider type, so the hint it writes depends on that value.
                        commandText.Append("select tk.ProductListTileID, tk.ProductListKeywordID from ProductListTilesToKeywords tk")
                            .AppendWithNoLock(localDataProviderType);
                        commandText.Append(" inner join ProductListTileToProductList tl")
                            .AppendWithNoLock(localDataProviderType);
                        commandText.Append(" on tl.ProductListTileID = tk.ProductListTileID");
                        // The join limits rows to tiles linked to this product list; a tile tagged
                        // with keywords but not linked to the list is left out.
                        commandText.Append(" where tl.ProductListID = @ProductListID");

                        command.CommandText = commandText.ToString();

                        // Column 0 is the tile ID and column 1 the keyword ID, matching the select
                        // order above.
                        using (IDataReader rdr = command.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                int tileId = rdr.GetInt32(0);
                                int keywordId = rdr.GetInt32(1);

                                // keywordId is passed as the key and tileId as the item. For
                                // example, rows (tile 5, keyword 1) and (tile 7, keyword 1) both
                                // go under key 1.
                                AddGroupedItem(keywordMapping, keywordId, tileId);
                            }
                        }
                    }

                    return keywordMapping;
                });
        }

        /// <summary>
        /// Gets the list of keywords for a Product List
        /// </summary>
        /// <param name="productListId">ID of the Product List to return keywords for</param>
        /// <param name="conn">Pre-loaded pplus database connection</param>
        /// <param name="localDataProviderType">DataProvider hints to use if not null</param>
        /// <param name="schemaVersion">The pplus db schema version</param>
        /// <param name="enableTranslator">Whether to perform localization or not</param>
        /// <param name="cache">FENMEROObjectCache to use for retrieving/caching this value</param>
        /// <param name="cacheSettings">DataAccessCacheTimeToLiveSettings to use for this method</param>
        /// <returns>List of Keywords associated with this Product List</returns>
        private static List<Tuple<int, string>> GetProductListKeywords(int productListId, OnDemandConnection conn,
            DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, bool enableTranslator,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Same schema gate as the uncached method, so old schemas never create a cache entry
            // here.
            if (schemaVersion < DBSchemaVersions.PredecessorLinkingAddedToDb_v108)
            {
                return new List<Tuple<int, string>>();
            }

            // The locale part of the key comes from GetLocaleCacheKey(enableTranslator), so
            // translated and untranslated results are stored under different keys.
            string locale = GetLocaleCacheKey(enableTranslator);

            // For list 42 the key joins "Keywords", 42 and the locale string with KeySeparator.
            string cacheKey = String.Join(KeySeparator, "Keywords", productListId, locale);

            return RunCachedLookup(cache, cacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.ProductListKeywords, cacheKey,
                () => GetProductListKeywordsUncached(productListId, conn, localDataProviderType, schemaVersion,
                    enableTranslator)
            );
        }

        /// <summary>
        /// Runs the keyword query directly with no caching. It returns one (ID, text) tuple per
        /// keyword used by any tile of the list. When translation is enabled, the text is the
        /// translation for the current culture if it is non-empty, otherwise the parent culture's
        /// translation, otherwise the stored keyword.
        /// </summary>
        private static List<Tuple<int, string>> GetProductListKeywordsUncached(int productListId,
            OnDemandConnection conn, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion,
            bool enableTranslator)
        {
            // Repeats the schema check so the method also holds when it is called without the
            // cached wrapper.
            if (schemaVersion < DBSchemaVersions.PredecessorLinkingAddedToDb_v108)
            {
                return new List<Tuple<int, string>>();
            }

            var keywords = new List<Tuple<int, string>>();

            using (IDbCommand command = conn.Connection.CreateCommand())
            {
                StringBuilder commandText = new StringBuilder();

                commandText.Append("select k.ID, k.Keyword");

                // The -1 values are only placeholders; they are read only when enableTranslator is
                // true, and in that case they have already been set to 2 and 3.
                int localizedColumnIndex = -1;
                int parentLocalizedColumnIndex = -1;

                // With translation on, two left joins add the translation for the current culture
                // as column 2 and the one for its parent culture as column 3; a missing
                // translation gives NULL rather than dropping the keyword.
                if (enableTranslator)
                {
                    commandText.Append(", c2.Keyword, pc2.Keyword");
                    // The opening parentheses wrap each join, a nesting style some providers need
                    // when several joins are chained.
                    commandText.Append(" from (( ProductListKeywords k").AppendWithNoLock(localDataProviderType);
                    commandText.Append(" left join (select c1.ID, c1.Keyword from ProductListKeywordsTranslations c1")
                        .AppendWithNoLock(localDataProviderType).Append(" where c1.LCID = @LCID) c2 on c2.ID = k.ID )");

                    commandText.Append(" left join (select pc1.ID, pc1.Keyword from ProductListKeywordsTranslations pc1")
                        .AppendWithNoLock(localDataProviderType).Append(" where pc1.LCID = @ParentLCID) pc2 on pc2.ID = k.ID )");

                    // LCIDs come from the thread's current culture at call time, so the result
                    // differs by culture. This is why the cache key in the caller includes a
                    // locale part.
                    DBFactory.AddParameterInt32(command, "@LCID", CultureInfo.CurrentCulture.LCID);
                    // For a culture such as fr-CA, Parent is the neutral fr culture, so a French
                    // translation is used when no fr-CA translation exists.
                    DBFactory.AddParameterInt32(command, "@ParentLCID", CultureInfo.CurrentCulture.Parent.LCID);

                    // These indexes match the order of the two extra columns appended above.
                    localizedColumnIndex = 2;
                    parentLocalizedColumnIndex = 3;
                }
                else
                {
                    // Without translation only ID and Keyword are selected, so the reader has just
                    // columns 0 and 1.
                    commandText.Append(" from ProductListKeywords k").AppendWithNoLock(localDataProviderType);
                }

                // The subquery picks keyword IDs tagged on any tile linked to the list; each
                // keyword appears once even if several tiles use it.
                commandText.Append(" where k.ID in (select tk.ProductListKeywordID from ProductListTilesToKeywords tk inner join ProductListTileToProductList tl on tl.ProductListTileID = tk.ProductListTileID where tl.ProductListID = @ProductListID)");

                command.CommandText = commandText.ToString();

                // Added after the text is set; all three parameters are bound by name.
                DBFactory.AddParameterInt32(command, "@ProductListID", productListId);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Keyword is read with GetString with no null check, so a NULL base
                        // keyword would throw here.
                        int id = reader.GetInt32(0);

                        var keyword = reader.GetString(1);

                        // grab a localized version of the value if we have one
                        if (enableTranslator)
                        {
                            // Both NULL and an empty string count as no translation, so an empty
                            // translated value falls through to the parent culture and then to the
                            // base keyword.
                            if (!reader.IsDBNull(localizedColumnIndex) &&
                                !String.IsNullOrEmpty(reader.GetString(localizedColumnIndex)))
                            {
                                keyword = reader.GetString(localizedColumnIndex);
                            }
                            else if (!reader.IsDBNull(parentLocalizedColumnIndex) &&
                                     !String.IsNullOrEmpty(reader.GetString(parentLocalizedColumnIndex)))
                            {
                                // Reached only when the current-culture value is missing or empty
                                // and the parent-culture value is present and non-empty.
                                keyword = reader.GetString(parentLocalizedColumnIndex);
                            }
                        }

                        // Rows keep the order the database returns them in; the query has no order
                        // by clause.
                        keywords.Add(new Tuple<int, string>(id, keyword));
                    }
                }
            }

            return keywords;
        }

        /// <summary>
        /// Fills each answer's MatchingTileIds with the tiles linked to that answer. When
        /// productListTileID is set, only that one tile is considered; otherwise every tile linked
        /// to productListID is. The method returns nothing and changes the answer objects inside
        /// questions in place.
        /// </summary>
        private static void GetProductListTileAnswerMappings(List<ProductListQuestion> questions, int productListID,
            int? productListTileID, OnDemandConnection pplusConn, DataProviderType? localDataProviderType)
        {
            // A two-level lookup from question ID to answer ID to answer, so each database row is
            // resolved without scanning the lists.
            var questionAnswerIdMapping = new Dictionary<Guid, Dictionary<Guid, ProductListAnswer>>();

            foreach (ProductListQuestion question in questions)
            {
                var answerIdMapping = new Dictionary<Guid, ProductListAnswer>();
                // Add throws on a duplicate key, so questions must have distinct IDs and each
                // question's answers distinct IDs.
                questionAnswerIdMapping.Add(question.ID, answerIdMapping);

                foreach (ProductListAnswer answer in question.Answers)
                {
                    // The same answer object is stored, not a copy, so updates made through this
                    // map show up in questions.
                    answerIdMapping.Add(answer.ID, answer);
                }
            }

            // The query runs on the wrapped connection of the OnDemandConnection.
            using (IDbCommand command = pplusConn.Connection.CreateCommand())
            {
                command.CommandText = "SELECT ta.ProductListTileID, ta.ProductListQuestionID, ta.ProductListAnswerID FROM ProductListTileToProductListAnswer ta ";
                
                // With no tile ID, the filter is every tile linked to the product list; with one,
                // only that tile's rows are read and productListID is not used.
                if (!productListTileID.HasValue)
                {
                    command.CommandText += "WHERE ta.ProductListTileID IN (SELECT tl.ProductListTileID FROM ProductListTileToProductList tl WHERE tl.ProductListID = @ProductListID)";
                    DBFactory.AddParameterInt32(command, "@ProductListID", productListID);
                }
                else
                {
                    // The text is extended by string concatenation, and the value is passed as a
                    // parameter.
                    command.CommandText += "WHERE ta.ProductListTileID = @ProductListTileID";
                    DBFactory.AddParameterInt32(command, "@ProductListTileID", productListTileID.Value);
                }

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int matchingTileId = reader.GetInt32(0);

                        // Question and answer IDs are read through DBFactory.GetGUID with the
                        // provider type rather than a typed getter.
                        var questionId = DBFactory.GetGUID(localDataProviderType, reader[1]);

                        var answerId = DBFactory.GetGUID(localDataProviderType, reader[2]);

                        Dictionary<Guid, ProductListAnswer> questionAnswerMappings;
                        ProductListAnswer answer;

                        // Rows whose question or answer is not among the loaded questions are
                        // skipped quietly instead of failing.
                        if (questionAnswerIdMapping.TryGetValue(questionId, out questionAnswerMappings) &&
                            questionAnswerMappings.TryGetValue(answerId, out answer))
                        {
                            // MatchingTileIds must already be a list; GetProductListQuestions
                            // creates an empty one for every answer it builds. A tile linked to
                            // the same answer twice is added twice.
                            answer.MatchingTileIds.Add(matchingTileId);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the questions of a product list, each with its answers, using two queries on one
        /// command. The first query creates the questions in QuestionOrder. The second attaches
        /// answers in AnswerOrder, so each question's Answers list ends up sorted by answer order.
        /// Display texts go through Translate, which receives the translation table, the record ID
        /// and the field name.
        /// </summary>
        private static List<ProductListQuestion> GetProductListQuestions(IDbConnection pplusConn,
            DataProviderType? localDataProviderType, int productListID, bool enableTranslator, Translator translator)
        {
            var questions = new List<ProductListQuestion>();

            using (IDbCommand query = pplusConn.CreateCommand())
            {
                // The single parameter stays on the command, so both queries below use it.
                DBFactory.AddParameterInt32(query, "@ProductListID", productListID);

                // get questions for this product list
                query.CommandText =
                    @"
                            select distinct q.QuestionID, q.DisplayName, q.BackendName, q.QuestionOrder, q.InfoLinkURL, q.HelpText 
                            from ProductListQuestionsToAnswers qa
                            inner join ProductListQuestions q on qa.QuestionID = q.QuestionID
                            where qa.ProductListID = @ProductListID
                            order by q.QuestionOrder";

                // This reader is disposed before the second query runs on the same command and
                // connection.
                using (IDataReader rdr = query.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        // The question ID is needed both as the key for matching answers and as
                        // the record key for translation.
                        Guid questionID = DBFactory.GetGUID(localDataProviderType, rdr[0]);

                        // DisplayName and BackendName use GetString with no null check, so NULL
                        // values in those columns would throw; the optional columns 4 and 5 are
                        // checked first.
                        var question = new ProductListQuestion
                        {
                            ID = questionID,
                            DisplayName = Translate(rdr.GetString(1),
                                TranslationTables.Questions_DisplayName, questionID.ToString(),
                                "DisplayName", enableTranslator, translator),
                            BackendName = rdr.GetString(2),
                            DisplayOrder = rdr.GetInt32(3)
                        };

                        // A NULL column leaves the property at its default, and Translate is not
                        // called.
                        if (!rdr.IsDBNull(4))
                        {
                            question.InfoLinkURL = Translate(rdr.GetString(4),
                                TranslationTables.ProductListTiles_DisplayName,
                                questionID.ToString(), "InfoLinkURL",
                                enableTranslator, translator);
                        }

                        if (!rdr.IsDBNull(5))
                        {
                            question.HelpText = Translate(rdr.GetString(5),
                                TranslationTables.Questions_DisplayName,
                                questionID.ToString(), "HelpText",
                                enableTranslator, translator);
                        }

                        // Every question starts with an empty answer list, so a question whose
                        // answers are filtered out by the join still has a non-null, empty list.
                        question.Answers = new List<ProductListAnswer>();

                        questions.Add(question);
                    }
                }

                // This join returns one row per question-answer link of the list; an answer linked
                // to two questions is built twice as two separate objects.
                query.CommandText =
                    @"
                            select qa.QuestionID, a.AnswerID, a.DisplayName, a.BackendName, a.AnswerOrder, a.InfoLinkURL, a.HelpText, a.HelpImage
                            from ProductListQuestionsToAnswers qa
                            inner join ProductListAnswers a on a.AnswerID  = qa.AnswerID
                            where qa.ProductListID = @ProductListID
                            order by a.AnswerOrder
                            ";

                // The rows are ordered only by AnswerOrder; the grouping by question happens in
                // code through the lookup below.
                using (IDataReader rdr = query.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        // This is a linear search through questions for each answer row, so the
                        // work grows with questions times answers. GetGUID is evaluated again for
                        // each question compared.
                        ProductListQuestion question =
                            questions.FirstOrDefault(x => x.ID == DBFactory.GetGUID(localDataProviderType,
                                rdr[0]));

                        // An answer whose question was not returned by the first query is dropped.
                        if (question != null)
                        {
                            Guid answerID = DBFactory.GetGUID(localDataProviderType, rdr[1]);

                            // As with questions, DisplayName and BackendName must be non-NULL,
                            // while columns 5 to 7 are optional.
                            var answer = new ProductListAnswer
                            {
                                ID = answerID,
                                DisplayName = Translate(rdr.GetString(2),
                                    TranslationTables.Answers_DisplayName,
                                    answerID.ToString(), "DisplayName",
                                    enableTranslator, translator),
                                BackendName = rdr.GetString(3),
                                DisplayOrder = rdr.GetInt32(4)
                            };

                            if (!rdr.IsDBNull(5))
                            {
                                answer.InfoLinkURL = Translate(rdr.GetString(5),
                                    TranslationTables.ProductListTiles_DisplayName,
                                    answerID.ToString(), "InfoLinkURL",
                                    enableTranslator, translator);
                            }

                            if (!rdr.IsDBNull(6))
                            {
                                answer.HelpText = Translate(rdr.GetString(6),
                                    TranslationTables.Answers_DisplayName,
                                    answerID.ToString(), "HelpText",
                                    enableTranslator, translator);
                            }

                            if (!rdr.IsDBNull(7))
                            {
                                answer.HelpImage = Translate(rdr.GetString(7),
                                    TranslationTables.Answers_DisplayName,
                                    answerID.ToString(), "HelpImage",
                                    enableTranslator, translator);
                            }

                            // Created empty here so that GetProductListTileAnswerMappings can
                            // append tile IDs without a null check.
                            answer.MatchingTileIds = new List<int>();

                            // Because rows arrive sorted by AnswerOrder, appending keeps each
                            // question's answers in that order.
                            question.Answers.Add(answer);
                        }
                    }
                }
            }

            // Questions are in QuestionOrder because the first query sorted them and rows were
            // appended in order.
            return questions;
        }

        /// <summary>
        /// Loads every tile linked to the product list, then attaches window-set IDs with a second
        /// query on the same command, and keeps only tiles that have at least one window set. Tiles
        /// keep the order the first query returns them in.
        /// </summary>
        private static List<ProductListTile> GetProductListTiles(IDbConnection pplusConn,
            DataProviderType? localDataProviderType, int productListID, int currentBrandID,
            string configuratorImagesRelativePath, bool enableTranslator, Translator translator,
            DBSchemaVersions schemaVersion)
        {
            var tiles = new List<ProductListTile>();

            // Lets window-set rows find their tile by ID without scanning the list. Add throws if
            // the first query returns the same tile ID twice.
            var allTilesById = new Dictionary<int, ProductListTile>();

            ProductListTile tile;

            using(IDbCommand command = pplusConn.CreateCommand())
            {
                // A null backend name makes the builder select all tiles of the list rather than
                // one.
                BuildProductListTileCommand(command, localDataProviderType, schemaVersion, productListID, null);

                using(IDataReader reader = command.ExecuteReader())
                {
                    while(reader.Read())
                    {
                        tile = GetProductListTileFromReader(reader, currentBrandID, configuratorImagesRelativePath,
                            enableTranslator, translator);

                        tiles.Add(tile);
                        // The same object is stored in both collections, so setting WindowSetIds
                        // through the dictionary also changes the object in tiles.
                        allTilesById.Add(tile.Id, tile);
                    }
                }

                // The command text is replaced without clearing the parameters that
                // BuildProductListTileCommand added.
                command.CommandText =
                    @"
select 
    tw.ProductListTileID, 
    tw.WindowSetID 
from 
    ProductListTilesToWindowSets tw 
    inner join WindowSets w 
        on tw.WindowSetID = w.WindowSetID 
where 
    tw.ProductListTileID in 
        (
            select 
                tl.ProductListTileID 
            from 
                ProductListTileToProductList tl 
            where 
                tl.ProductListID = @ProductListID
        )";

                // The tile reader above is already disposed by its using block, so this second
                // reader runs alone on the connection.
                using (var tileWindowSetReader = command.ExecuteReader())
                {
                    while (tileWindowSetReader.Read())
                    {
                        var windowSetId = tileWindowSetReader.GetInt32(1);
                        // The inner join with WindowSets means a link to a window set that is
                        // missing from that table never reaches this point.
                        if (allTilesById.TryGetValue(tileWindowSetReader.GetInt32(0), out tile))
                        {
                            // WindowSetIds stays null until the first match, which is why the
                            // removal below checks both for null and for an empty list.
                            if (tile.WindowSetIds == null)
                            {
                                tile.WindowSetIds = new List<int>();
                            }
                            tile.WindowSetIds.Add(windowSetId);
                        }
                    }
                }
            }

            // Remove all tiles that are not linked to any window set
            tiles.RemoveAll(x => x.WindowSetIds == null || x.WindowSetIds.Count == 0);
            
            // For example, if tiles 1, 2 and 3 load and only 1 and 3 have window-set rows, the
            // result is [1, 3].
            return tiles;
        }

        /// <summary>
        /// Looks up one tile of the list by backend name and fills its window-set IDs. It returns
        /// null when no tile matches. Unlike GetProductListTiles, a tile with no window sets is
        /// still returned, with an empty WindowSetIds list.
        /// </summary>
        private static ProductListTile GetProductListTile(IDbConnection pplusConn, DataProviderType? localDataProviderType, int productListID, string productListTileBackendName, int currentBrandID,
            string configuratorImagesRelativePath, bool enableTranslator, Translator translator, DBSchemaVersions schemaVersion)
        {
            ProductListTile productListTile = null;

            using (IDbCommand command = pplusConn.CreateCommand())
            {
                // Passing the backend name adds the name parameter and the extra condition on
                // t.BackendName.
                BuildProductListTileCommand(command, localDataProviderType, schemaVersion, productListID, productListTileBackendName);

                using (IDataReader rdr = command.ExecuteReader())
                {
                    // Only the first row is read; if several tiles in the list share the backend
                    // name, the rest are ignored.
                    if (rdr.Read())
                    {
                        productListTile = GetProductListTileFromReader(rdr, currentBrandID,
                            configuratorImagesRelativePath, enableTranslator, translator);
                    }
                }

                // The window-set query is skipped entirely when no tile was found.
                if (productListTile != null)
                {
                    command.CommandText =
                        @"
select 
    tw.WindowSetID 
from 
    ProductListTilesToWindowSets tw 
    inner join WindowSets w 
        on tw.WindowSetID = w.WindowSetID 
WHERE 
    tw.ProductListTileID = @tileId";

                    // Parameters are cleared so the list ID and backend name from the tile query
                    // do not stay bound next to @tileId.
                    command.Parameters.Clear();
                    DBFactory.AddParameterInt32(command, "@tileId", productListTile.Id);

                    // Each row adds one window-set ID; rows come back in whatever order the
                    // database returns them.
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var windowSetId = reader.GetInt32(0);
                            if (productListTile.WindowSetIds == null)
                            {
                                productListTile.WindowSetIds = new List<int>();
                            }

                            productListTile.WindowSetIds.Add(windowSetId);
                        }
                    }

                    // Makes sure callers always get a non-null list when a tile is returned, even
                    // if no rows matched.
                    if (productListTile.WindowSetIds == null)
                    {
                        productListTile.WindowSetIds = new List<int>();
                    }
                }
            }

            // Null when no tile matched; otherwise a tile whose WindowSetIds is never null.
            return productListTile;
        }

        /// <summary>
        /// Prepares a text command that selects tiles of a product list, optionally limited to one
        /// backend name. It always yields the same nine columns in the same order, indexes 0 to 8,
        /// which GetProductListTileFromReader reads by position. Parameters are cleared first, so a
        /// command can be passed here more than once.
        /// </summary>
        private static void BuildProductListTileCommand(IDbCommand command, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int productListID, string productListTileBackendName)
        {
            // Null means all tiles of the list; any other value, including an empty string, means
            // filter by that name.
            bool isGettingSpecificTile = productListTileBackendName != null;

            // Clearing first prevents duplicate parameter names when the same command is reused.
            command.Parameters.Clear();

            DBFactory.AddParameterInt32(command, "@productListID", productListID);

            // The parameter type follows the schema version. From DisplayOrderInListAddedToDb_v102
            // onward it is Unicode with length 50, before that ANSI with length 50, as the comment
            // below says.
            if (isGettingSpecificTile)
            {
                // If the version of PPlus supports DisplayOrderInList, BackendName is an Unicode(50) else it is an Ansi(50). 
                if (schemaVersion >= DBSchemaVersions.DisplayOrderInListAddedToDb_v102)
                {
                    // The length of 50 is passed with the parameter; how a longer value is handled
                    // depends on DBFactory and the provider.
                    DBFactory.AddParameterUnicodeString(command, "@productListTileBackendName", productListTileBackendName, 50);
                }
                else
                {
                    DBFactory.AddParameterAnsiString(command, "@productListTileBackendName", productListTileBackendName, 50);
                }
            }

            StringBuilder commandBuilder = new StringBuilder();
            commandBuilder.Append(
                "SELECT t.ID, t.BackendName, t.DisplayName, t.ImageLocation, t.Header, t.Description, t.InfoLinkURL, t.DisplayOrder as GeneralDisplayOrder");

            // From PerListTileDisplayOrderAddedToDB_v109 onward the per-list order comes from the
            // link table; older schemas select NULL under the same alias, so column 8 always
            // exists.
            if (schemaVersion >= DBSchemaVersions.PerListTileDisplayOrderAddedToDB_v109)
            {
                commandBuilder.Append(", tl.DisplayOrder as ListSpecificDisplayOrder");
            }
            else
            {
                // The NULL column keeps the column count fixed, and the reader turns it into
                // int.MaxValue.
                commandBuilder.Append(", NULL as ListSpecificDisplayOrder");
            }

            // The no-lock hint is added after each table reference, depending on the provider
            // type.
            commandBuilder.Append(" FROM ProductListTiles t").AppendWithNoLock(localDataProviderType);
            commandBuilder.Append(" INNER JOIN ProductListTileToProductList tl")
                                            .AppendWithNoLock(localDataProviderType).Append(
                                                " ON tl.ProductListTileID = t.ID");
            commandBuilder.Append(" WHERE tl.ProductListID = @productListID");
            // Must match the parameter added above under the same isGettingSpecificTile flag, so
            // the placeholder and the parameter are always present together.
            if (isGettingSpecificTile)
            {
                commandBuilder.Append(" AND t.BackendName = @productListTileBackendName");
            }
            command.CommandText = commandBuilder.ToString();

            // Set explicitly because the command may have been used before.
            command.CommandType = CommandType.Text;
        }

        /// <summary>
        /// Turns the current reader row into a ProductListTile by column position, which matches
        /// the order set by BuildProductListTileCommand. Text fields go through Translate with the
        /// tile ID as the record key. NULL optional texts become null, and NULL display orders
        /// become int.MaxValue.
        /// </summary>
        private static ProductListTile GetProductListTileFromReader(IDataReader reader, int currentBrandID, string configuratorImagesRelativePath, bool enableTranslator, Translator translator)
        {
            // Convert.ToInt32 accepts whatever numeric type the provider returns for the ID
            // column.
            int id = Convert.ToInt32(reader[0]);
            string sId = id.ToString();

            string backendName = reader[1].ToString();

            string displayName = Translate(reader[2].ToString(),
                TranslationTables.ProductListTiles_DisplayName,
                sId,
                "DisplayName",
                enableTranslator, translator);

            string imageLocation = null;
            // Columns 3 to 6 are translated only when not DBNull; otherwise the field stays null
            // and Translate is never called.
            if (reader[3] != DBNull.Value)
            {
                imageLocation = Translate(reader[3].ToString(),
                    TranslationTables.ProductListTiles_DisplayName,
                    sId,
                    "ImageLocation",
                    enableTranslator, translator);
            }

            string header = null;
            if (reader[4] != DBNull.Value)
            {
                header = Translate(reader[4].ToString(),
                    TranslationTables.ProductListTiles_DisplayName,
                    sId,
                    "Header",
                    enableTranslator, translator);
            }

            string description = null;
            if (reader[5] != DBNull.Value)
            {
                description = Translate(reader[5].ToString(),
                    TranslationTables.ProductListTiles_DisplayName,
                    sId,
                    "Description",
                    enableTranslator, translator);
            }

            string infoLinkURL = null;
            if (reader[6] != DBNull.Value)
            {
                infoLinkURL = Translate(reader[6].ToString(),
                    TranslationTables.ProductListTiles_DisplayName,
                    sId,
                    "InfoLinkURL",
                    enableTranslator, translator);
            }

            // A missing order becomes int.MaxValue, so in an ascending sort such tiles come after
            // every tile with a real order; for example orders 2, NULL and 1 sort as 1, 2, then
            // the NULL one.
            var generalDisplayOrder = int.MaxValue;
            if (reader[7] != DBNull.Value)
            {
                generalDisplayOrder = Convert.ToInt32(reader[7]);
            }

            // Always int.MaxValue for schemas before PerListTileDisplayOrderAddedToDB_v109,
            // because the builder selects NULL there.
            var listSpecificDisplayOrder = int.MaxValue;
            if (reader[8] != DBNull.Value)
            {
                listSpecificDisplayOrder = Convert.ToInt32(reader[8]);
            }

            // BrandId and ConfiguratorImagesRelativePath come from the caller, not from the row,
            // so every tile from one call shares them.
            return new ProductListTile
            {
                BrandId = currentBrandID,
                Id = id,
                BackendName = backendName,
                DisplayName = displayName,
                ImageLocation = imageLocation,
                Header = header,
                Description = description,
                InfoLinkURL = infoLinkURL,
                GeneralDisplayOrder = generalDisplayOrder,
                ListSpecificDisplayOrder = listSpecificDisplayOrder,
                ConfiguratorImagesRelativePath = configuratorImagesRelativePath
            };
        }

        /// <summary>
        /// Get the IDs of the records in the given table that are hidden by the matching product filters
        /// </summary>
        /// <param name="client">Filter for client settings on ProductFilterSet</param>
        /// <param name="user">Filter for security settings on ProductFilterSet</param>
        /// <param name="currentContext">Filter for webconfigurator context on ProductFilterSet</param>
        /// <param name="connection">Connection to query FENMERO database</param>
        /// <param name="schemaVersion">PPlus schema version</param>
        /// <param name="providerType">The provider type to pass to AppendWithNoLock.</param>
        /// <param name="cache">FENMEROObjectCache to use for retrieving/caching this value</param>
        /// <param name="cacheSettings">DataAccessCacheTimeToLiveSettings to use for this method</param>
        /// <param name="tableName">Table linking product filters to records</param>
        /// <param name="columnName">Column holding the record ID</param>
        private static HashSet<int> GetRecordsHiddenByProductFilters(ClientInfo client, clsUser user,
            WebConfiguratorContext currentContext, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, string tableName,
            string columnName)
        {
            // The cached set is wrapped in a new HashSet, so a caller that changes the returned
            // set does not change what the cache holds.
            return new HashSet<int>(
                RunCachedLookup(
                    cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductFilters,
                    CreateProductFilteringCacheKey(tableName, client, user, currentContext),
                    () =>
                    {
                        // Matching filters come from a separate cached lookup; each tuple holds a
                        // filter ID in Item1 and whether the filter includes (true) or excludes
                        // (false) in Item2.
                        var matchingProductFilters = GetMatchingProductFilters(client, user, currentContext, connection,
                            schemaVersion, providerType, cache, cacheSettings);

                        // Shortcut by checking to see if every match is a match for an Include filter
                        if (matchingProductFilters.Count == 0 ||
                            matchingProductFilters.All(x => x.Item2))
                        {
                            // With no matching filters, or only inclusive ones, nothing can be
                            // hidden, so no record query runs.
                            return new HashSet<int>();
                        }

                        // Records named by exclusive filters go into hiddenRecordIDs and records
                        // named by inclusive filters into includedRecordIDs; inclusion wins at the
                        // end.
                        var hiddenRecordIDs = new HashSet<int>();
                        var includedRecordIDs = new HashSet<int>();

                        using (IDbCommand command = connection.Connection.CreateCommand())
                        {
                            StringBuilder commandText = new StringBuilder();
                            // tableName and columnName are placed into the SQL text as identifiers
                            // rather than as parameters; only the filter ID is parameterized.
                            commandText.Append("select ").Append(columnName).Append(" from ")
                                .Append(tableName).AppendWithNoLock(providerType).Append(" where ProductFilterID = @ProductFilterID");

                            command.CommandText = commandText.ToString();

                            // One query runs per matching filter, reusing the same command text
                            // and swapping the parameter each time.
                            foreach (var matchingFilter in matchingProductFilters)
                            {
                                HashSet<int> recordIDs;

                                if (matchingFilter.Item2)
                                {
                                    recordIDs = includedRecordIDs;
                                }
                                else
                                {
                                    recordIDs = hiddenRecordIDs;
                                }

                                // Clearing before each add keeps exactly one @ProductFilterID
                                // bound for each run.
                                command.Parameters.Clear();
                                DBFactory.AddParameterInt32(command, "@ProductFilterID", matchingFilter.Item1);

                                using (IDataReader rdr = command.ExecuteReader())
                                {
                                    while (rdr.Read())
                                    {
                                        recordIDs.Add(rdr.GetInt32(0));
                                    }
                                }
                            }
                        }

                        // For example, an inclusive filter naming records {1, 2} and an exclusive
                        // one naming {2, 3} give hidden {2, 3} minus {1, 2}, which is {3}.
                        hiddenRecordIDs.ExceptWith(includedRecordIDs);

                        return hiddenRecordIDs;
                    }));
        }

        /// <summary>
        /// Returns a string that can be used as a cache key for cache entries that depend on product filter results
        /// </summary>
        /// <param name="table">Table/section name</param>
        /// <param name="client">Client being used for querying product filters</param>
        /// <param name="user">User being used for querying product filters</param>
        /// <param name="currentContext">Context being used for querying product filters</param>
        private static string CreateProductFilteringCacheKey(string table, ClientInfo client, clsUser user,
            WebConfiguratorContext currentContext)
        {
            // A null client or user gives a null element, which String.Join writes as an empty
            // string; for example table "T", no client, user 7 and context 2 give "T", "", "7" and
            // "2" joined by KeySeparator.
            return String.Join(KeySeparator, table, client?.ClientID.ToString(), user?.UserID.ToString(), ((int)currentContext).ToString());
        }

        /// <summary>
        /// Get product filters that match the current client/user/context based on the client grouping and PPlus security settings they have.
        /// Return an Item1 of the product filters ID, and an Item2 of whether this filter is Inclusive (true) or Exclusive (false).
        /// </summary>
        /// <param name="client">Filter for client settings on ProductFilterSet</param>
        /// <param name="user">Filter for security settings on ProductFilterSet</param>
        /// <param name="currentContext">Filter for webconfigurator context on ProductFilterSet</param>
        /// <param name="connection">Connection to query FENMERO database</param>
        /// <param name="schemaVersion">PPlus schema version</param>
        /// <param name="providerType">Provider type to pass to AppendWithNoLock</param>
        /// <param name="cache">FENMEROObjectCache to use for retrieving/caching this value</param>
        /// <param name="cacheSettings">DataAccessCacheTimeToLiveSettings to use for this method</param>
        internal static List<Tuple<int, bool>> GetMatchingProductFilters(ClientInfo client, clsUser user,
            WebConfiguratorContext currentContext, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // The cached list is copied into a new list, so callers may change the result without
            // changing the cache entry. The "ProductFilters" table name keeps this key apart from
            // the per-table keys of GetRecordsHiddenByProductFilters.
            return new List<Tuple<int, bool>>(
                RunCachedLookup(
                    cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductFilters,
                    CreateProductFilteringCacheKey("ProductFilters", client, user, currentContext),
                    () => GetMatchingProductFiltersImplementation(client, user, currentContext, connection,
                        schemaVersion, providerType, cache, cacheSettings)));
        }

        /// <summary>
        /// Reads every product filter row and keeps those that match the client, user and context,
        /// returning (filter ID, isInclusive) pairs in row order. Client grouping IDs are fetched
        /// at most once, and only when a filter with a grouping is seen.
        /// </summary>
        private static List<Tuple<int, bool>> GetMatchingProductFiltersImplementation(ClientInfo client, clsUser user,
            WebConfiguratorContext currentContext, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var allProductFilters = new List<Tuple<int, int?, string, WebConfiguratorContext?, bool>>();

            using (IDbCommand command = connection.Connection.CreateCommand())
            {
                StringBuilder commandText = new StringBuilder("select ID, PKClientGroupingID");

                // Schemas before ContextAddedToProductFilters_v107 select NULL for the three newer
                // columns, so column indexes 2 to 4 are valid for every version and those filters
                // have no security setting or context restriction.
                if (schemaVersion < DBSchemaVersions.ContextAddedToProductFilters_v107)
                {
                    commandText.Append(
                        ", NULL as SecuritySettingName, NULL as ConfiguratorContext, NULL as FilterDirection");
                }
                else
                {
                    commandText.Append(", SecuritySettingName, ConfiguratorContext, FilterDirection");
                }

                commandText.Append(" from ProductFilters").AppendWithNoLock(providerType);

                command.CommandText = commandText.ToString();
                using (IDataReader rdr = command.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        var id = rdr.GetInt32(0);
                        // Each nullable column becomes null when it is DBNull, and null later
                        // means no restriction on that criterion.
                        var productFilterClientGroupingId = rdr.IsDBNull(1) ? null : new int?(rdr.GetInt32(1));
                        var productFilterSecuritySettingName = rdr.IsDBNull(2) ? null : rdr.GetString(2);
                        var productFilterWebConfiguratorContext = rdr.IsDBNull(3)
                            ? null
                            : new WebConfiguratorContext?((WebConfiguratorContext)Convert.ToInt32(rdr[3]));
                        // A NULL direction counts as exclusive, so every filter on older schemas
                        // hides records.
                        var isInclusiveFilter = !rdr.IsDBNull(4) && Convert.ToBoolean(rdr[4]);

                        allProductFilters.Add(
                            new Tuple<int, int?, string, WebConfiguratorContext?, bool>(id,
                                productFilterClientGroupingId,
                                productFilterSecuritySettingName, productFilterWebConfiguratorContext,
                                isInclusiveFilter));
                    }
                }
            }

            // Stays null until a filter with a client grouping is found; it is used only for such
            // filters, so it is always loaded before DoesProductFilterMatch reads it.
            HashSet<int> clientGroupingIds = null;

            var matchingProductFilters = new List<Tuple<int, bool>>();
            
            // Any ProductFilter which had a matching context, and either no Client Grouping, or Client Grouping
            // that matches our client's grouping
            //
            // Since the number of product filters should ideally be relatively small,
            // we can do the filtering of the rest here
            foreach (Tuple<int, int?, string, WebConfiguratorContext?, bool> productFilter in allProductFilters)
            {
                // defer getting/initializing the list of client grouping ids associated with this client's grouping
                // until we know we need it - which isn't guaranteed
                if (productFilter.Item2 != null && clientGroupingIds == null)
                {
                    // Called at most once per invocation, because after the first call
                    // clientGroupingIds is no longer null.
                    clientGroupingIds = GetClientGroupingIds(connection.Connection, providerType, client, schemaVersion,
                        cache, cacheSettings);
                }

                // The set is passed even when null; DoesProductFilterMatch only reads it when the
                // filter's own grouping ID is non-null, and in that case it has been loaded above.
                if (DoesProductFilterMatch(client, user, currentContext, productFilter.Item2, productFilter.Item3,
                    productFilter.Item4, clientGroupingIds))
                {
                    matchingProductFilters.Add(new Tuple<int, bool>(productFilter.Item1, productFilter.Item5));
                }
            }

            return matchingProductFilters;
        }

        /// <summary>
        /// Returns true only when the filter passes all three checks: context, client grouping and
        /// security setting. Each criterion that is null on the filter puts no restriction on the
        /// match. The checks stop at the first one that fails.
        /// </summary>
        private static bool DoesProductFilterMatch(ClientInfo client, clsUser user,
            WebConfiguratorContext currentContext, int? clientGroupingID,
            string securitySettingName, WebConfiguratorContext? filterContext,
            HashSet<int> matchingClientGroupingIds)
        {
            // A filter with no context applies everywhere; otherwise it must equal currentContext
            // exactly.
            if (filterContext != null && filterContext != currentContext)
            {
                return false;
            }


            // matchingClientGroupingIds is read only in this branch, which is why the caller can
            // pass null when no filter has a grouping.
            if (clientGroupingID != null)
            {
                if (!matchingClientGroupingIds.Contains(clientGroupingID.Value))
                {
                    return false;
                }
            }

            // With a security setting present, a null user never matches; otherwise the result of
            // user.ValidateSecurity decides.
            if (securitySettingName != null)
            {
                if (user == null || !user.ValidateSecurity(securitySettingName))
                {
                    return false;
                }
            }

            // A filter with all three criteria null matches every client, user and context.
            return true;
        }

        /// <summary>
        /// Gets a list of AttributesTableFormat for each table
        /// </summary>
        /// <param name="connection">Connection to query PPlus database</param>
        /// <param name="attributesTableType">Type of attributes table to get the formats for</param>
        /// <param name="schemaVersion">PPlus database schema version</param>
        /// <param name="cache">FENMEROObjectCache to use for retrieving/caching this value</param>
        /// <param name="cacheSettings">DataAccessCacheTimeToLiveSettings to use for this method</param>
        /// <returns>List of AttributesTableFormat for each table in Attributes, indexed by the PK of the
        /// table. For instance, Index 0 would be the AttributesTableFormat for ID = 0 - this is the 
        /// format for the Default table. Index 1 would be the format for the Generic AttributesTable
        /// so on and so forth</returns>
        internal static Dictionary<int, AttributesTableFormat> GetAttributeTableFormats(IDbConnection connection, 
            AttributesTableType attributesTableType, DBSchemaVersions schemaVersion, FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // The key is only the attributes table type's name, so one entry per type is shared
            // whatever connection or schema version is passed.
            return RunCachedLookup(
                cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.AttributeTableFormat,
                attributesTableType.ToString(),
                () =>
                {
                    return GetAttributeTableFormatsImplementation(connection, attributesTableType, schemaVersion);
                });
        }
    }
}
