/*
 * Loads product-list data (keyword mappings, questions with answers, tiles with window sets,
 * answer-to-tile links) and works out which records product filters hide, all through ADO.NET
 * commands whose SQL is built as text. Several lookups go through RunCachedLookup with keys made
 * from a fixed prefix plus IDs, locale, or client, user and context, so the delegate only queries
 * the database when the lookup needs a value. Queries that need newer tables or columns branch on
 * DBSchemaVersions and return empty results or NULL placeholder columns on older schemas.
 * GetProductListQuestions has to run before GetProductListTileAnswerMappings, which only fills
 * MatchingTileIds on answers the former created. Filtering flows from GetMatchingProductFilters
 * through DoesProductFilterMatch into GetRecordsHiddenByProductFilters.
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

namespace WeltaRia.Data
{
    /// <summary>
    /// Contains common methods to the Paradigm Plus Data Access Layer
    /// </summary>
    internal partial class DataAccessStatic
    {
        #region Product List Keywords

        /// <summary>
        /// Returns a mapping of Keyword IDs to a list of Tile IDs with windows matching that keyword
        /// </summary>
        /// <returns></returns>
        private static Dictionary<int, List<int>> GetProductListTilesKeywordMapping(int productListId, OnDemandConnection conn, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Keywords were not supported prior to Database Schema version 108
            if (schemaVersion < DBSchemaVersions.Version108)
            {
                // Returns before the cache lookup, so older schemas neither query the database nor
                // store anything in the cache.
                return new Dictionary<int, List<int>>();
            }

            // The key holds only the product list ID and no locale, since the result contains IDs
            // and no text; the delegate runs only when RunCachedLookup needs to load the value.
            return RunCachedLookup<Dictionary<int, List<int>>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductListKeywords, string.Join(KeySeparator, "TilesPerId", productListId),
                () =>
                {
                    var result = new Dictionary<int, List<int>>();

                    using (var cmd = conn.Connection.CreateCommand())
                    {
                        DBFactory.AddParameterInt32(cmd, "@ProductListID", productListId);

                        var sb = new StringBuilder();

                        // Joining tile-keyword links to tile-list links keeps only keywords of
                        // tiles that belong to this product list, one row per tile-keyword pair.
                        sb.Append("select tk.ProductListTileID, tk.ProductListKeywordID from ProductListTilesToKeywords tk");
                        sb.AppendWithNoLock(localDataProviderType);

                        sb.Append(" inner join ProductListTileToProductList tl");
                        sb.AppendWithNoLock(localDataProviderType);

                        sb.Append(" on tl.ProductListTileID = tk.ProductListTileID");
                        sb.Append(" where tl.ProductListID = @ProductListID");

                        cmd.CommandText = sb.ToString();

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                int tileId = reader.GetInt32(0);
                                int keywordId = reader.GetInt32(1);

                                List<int> tileIdsForKeyword;
                                // Rows are grouped by keyword: the first row for a keyword creates
                                // its list and later rows append to it. Rows (tile 7, kw 3), (tile
                                // 9, kw 3), (tile 7, kw 4) give {3: [7, 9], 4: [7]}.
                                if (!result.TryGetValue(keywordId, out tileIdsForKeyword))
                                {
                                    tileIdsForKeyword = new List<int>();
                                    result.Add(keywordId, tileIdsForKeyword);
                                }
                                tileIdsForKeyword.Add(tileId);
                            }
                        }
                    }

                    return result;
                });
        }

        /// <summary>
        /// Returns a list of matching Keywords in order by Keyword Name
        /// </summary>
        /// <returns></returns>
        private static List<Tuple<int, string>> GetProductListKeywords(int productListId, OnDemandConnection conn, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, bool enableTranslator, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Keywords were not supported prior to Database Schema version 108
            if (schemaVersion < DBSchemaVersions.Version108)
            {
                // Same schema guard as the mapping method, so callers get an empty list on schemas
                // before Version108.
                return new List<Tuple<int, string>>();
            }

            // GetLocaleCacheKey's value for the translator flag is part of the key, because the
            // keyword text can differ with translation while the tile mapping above does not.
            var cacheKey = string.Join(KeySeparator, "Keywords", productListId, GetLocaleCacheKey(enableTranslator, null));

            return RunCachedLookup<List<Tuple<int, string>>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductListKeywords, cacheKey,
                () => { return GetProductListKeywordsUncached(productListId, conn, localDataProviderType, schemaVersion, enableTranslator); });
        }

        /// <summary>
        /// Runs the keyword query with no caching. The schema check is repeated so the method still
        /// returns an empty list when called directly.
        /// </summary>
        private static List<Tuple<int, string>> GetProductListKeywordsUncached(int productListId, OnDemandConnection conn, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, bool enableTranslator)
        {
            // Keywords were not supported prior to Database Schema version 108
            if (schemaVersion < DBSchemaVersions.Version108)
            {
                return new List<Tuple<int, string>>();
            }

            var keywords = new List<Tuple<int, string>>();

            using (var cmd = conn.Connection.CreateCommand())
            {
                var sb = new StringBuilder();
                sb.Append("select k.ID, k.Keyword");
                if (enableTranslator)
                {
                    // Columns 2 and 3 are the translations for the current culture and its parent
                    // culture. Both are left joins, so keywords without a translation still come
                    // back, with NULL in those columns.
                    sb.Append(", c2.Keyword, pc2.Keyword");

                    // Add locale specific translation
                    sb.Append(" from (( ProductListKeywords k");
                    sb.AppendWithNoLock(localDataProviderType);

                    sb.Append(" left join (select c1.ID, c1.Keyword from ProductListKeywordsTranslations c1");
                    sb.AppendWithNoLock(localDataProviderType).Append(" where c1.LCID = @LCID) c2 on c2.ID = k.ID )");
                    sb.Append(" left join (select pc1.ID, pc1.Keyword from ProductListKeywordsTranslations pc1");
                    sb.AppendWithNoLock(localDataProviderType).Append(" where pc1.LCID = @ParentLCID) pc2 on pc2.ID = k.ID )");

                    // The LCIDs come from the current culture at call time; for fr-CA, @LCID is
                    // that culture's LCID and @ParentLCID is the LCID of fr.
                    DBFactory.AddParameterInt32(cmd, "@LCID", CultureInfo.CurrentCulture.LCID);
                    DBFactory.AddParameterInt32(cmd, "@ParentLCID", CultureInfo.CurrentCulture.Parent.LCID);
                }
                else
                {
                    sb.Append(" from ProductListKeywords k");
                    sb.AppendWithNoLock(localDataProviderType);
                }

                // Limits keywords to those linked to at least one tile of the product list.
                // Because this is an IN subquery rather than a join, a keyword used by several
                // tiles still appears once.
                sb.Append(" where k.ID in (select tk.ProductListKeywordID from ProductListTilesToKeywords tk inner join ProductListTileToProductList tl on tl.ProductListTileID = tk.ProductListTileID where tl.ProductListID = @ProductListID)");

                cmd.CommandText = sb.ToString();

                // The parameter is added after the text is set; only its presence when the command
                // executes matters.
                DBFactory.AddParameterInt32(cmd, "@ProductListID", productListId);

                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var keywordId = reader.GetInt32(0);
                        var keyword = reader.GetString(1);

                        // Translate
                        if (enableTranslator)
                        {
                            // Fallback order is the current-culture translation, then the
                            // parent-culture translation, then the base keyword. NULL and empty
                            // strings both count as missing.
                            if (!reader.IsDBNull(2) && !string.IsNullOrEmpty(reader.GetString(2)))
                            {
                                keyword = reader.GetString(2);
                            }
                            else if (!reader.IsDBNull(3) && !string.IsNullOrEmpty(reader.GetString(3)))
                            {
                                keyword = reader.GetString(3);
                            }
                        }

                        keywords.Add(new Tuple<int, string>(keywordId, keyword));
                    }
                }
            }
            // Sorting is done in memory with the current culture's rules, so the order follows the
            // text actually returned, translated or not, rather than the database collation.
            keywords.Sort((a, b) => string.Compare(a.Item2, b.Item2, StringComparison.CurrentCulture));
            return keywords;
        }

        #endregion

        /// <summary>
        /// Get and/or append Mappings (Product List Tile to Answer) to a collection of Product List Questions
        /// </summary>
        /// <param name="questions">The list of questions to add mappings to.</param>
        /// <param name="productListID"></param>
        /// <param name="productListTileID">The tile to fetch answer mappings for. If null, will fetch all mappings for a product list.</param>
        /// <param name="pplusConn">DB Connection.</param>
        private static void GetProductListTileAnswerMappings(List<ProductListQuestion> questions, int productListID, int? productListTileID, OnDemandConnection pplusConn, DataProviderType? localDataProviderType)
        {
            // First and build a dictionary for looking up answers, to we can match the answer
            // when processing the mappings.
            var questionMap = new Dictionary<Guid, Dictionary<Guid, ProductListAnswer>>();
            // Indexes every answer by question ID, then by answer ID. Dictionary.Add throws if two
            // questions share an ID or one question has two answers with the same ID, and each
            // question's Answers must not be null.
            foreach (var question in questions)
            {
                var answerMap = new Dictionary<Guid, ProductListAnswer>();
                questionMap.Add(question.ID, answerMap);

                foreach (var answer in question.Answers)
                {
                    answerMap.Add(answer.ID, answer);
                }
            }

            // Now fetch the mappings 
            using (IDbCommand cmd = pplusConn.Connection.CreateCommand())
            {
                // With no tile ID, the mappings for every tile in the product list are read. With
                // a tile ID, only that tile's mappings are read and productListID is not used.
                cmd.CommandText = "SELECT ta.ProductListTileID, ta.ProductListQuestionID, ta.ProductListAnswerID FROM ProductListTileToProductListAnswer ta ";
                if (!productListTileID.HasValue)
                {
                    cmd.CommandText += "WHERE ta.ProductListTileID IN (SELECT tl.ProductListTileID FROM ProductListTileToProductList tl WHERE tl.ProductListID = @ProductListID)";
                    DBFactory.AddParameterInt32(cmd, "@ProductListID", productListID);
                }
                else
                {
                    cmd.CommandText += "WHERE ta.ProductListTileID = @ProductListTileID";
                    DBFactory.AddParameterInt32(cmd, "@ProductListTileID", productListTileID.Value);
                }


                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var tileId = reader.GetInt32(0);
                        var questionId = DBFactory.GetGUID(localDataProviderType, reader[1]);
                        var answerId = DBFactory.GetGUID(localDataProviderType, reader[2]);

                        Dictionary<Guid, ProductListAnswer> answerMap;
                        ProductListAnswer answer;

                        // Mappings whose question or answer is not in the supplied list are
                        // skipped. MatchingTileIds must already be a list, as
                        // GetProductListQuestions sets it.
                        if (questionMap.TryGetValue(questionId, out answerMap) && answerMap.TryGetValue(answerId, out answer))
                        {
                            answer.MatchingTileIds.Add(tileId);
                        }
                    }
                }
            }
        }

        private static List<ProductListQuestion> GetProductListQuestions(IDbConnection pplusConn, DataProviderType? localDataProviderType, int productListID, bool enableTranslator, Translator translator)
        {
            List<ProductListQuestion> questions = new List<ProductListQuestion>();

            // First fetch the questions
            using (IDbCommand cmd = pplusConn.CreateCommand())
            {
                DBFactory.AddParameterInt32(cmd, "@ProductListID", productListID);
                // distinct is needed because the join table has one row per question-answer pair;
                // without it, a question with three answers would come back three times.
                cmd.CommandText = @"
                            select distinct q.QuestionID, q.DisplayName, q.BackendName, q.QuestionOrder, q.InfoLinkURL, q.HelpText 
                            from ProductListQuestionsToAnswers qa
                            inner join ProductListQuestions q on qa.QuestionID = q.QuestionID
                            where qa.ProductListID = @ProductListID
                            order by q.QuestionOrder";

                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // This is a guaranteed non null field in the DDL for the ProductListQuestion
                        Guid id = DBFactory.GetGUID(localDataProviderType, reader[0]);

                        // Required columns are read directly. Nullable InfoLinkURL and HelpText
                        // are set below only when the column is not NULL, and are left unset
                        // otherwise.
                        var question = new ProductListQuestion
                        {
                            ID = id,
                            DisplayName = Translate(reader.GetString(1), TranslationTables.ProductListQuestions, id.ToString(), "DisplayName", enableTranslator, translator),
                            BackendName = reader.GetString(2),
                            DisplayOrder = reader.GetInt32(3),
                        };

                        if (!reader.IsDBNull(4))
                        {
                            question.InfoLinkURL = Translate(reader.GetString(4), TranslationTables.ProductListTiles, id.ToString(), "InfoLinkURL", enableTranslator, translator);
                        }

                        if (!reader.IsDBNull(5))
                        {
                            question.HelpText = Translate(reader.GetString(5), TranslationTables.ProductListQuestions, id.ToString(), "HelpText", enableTranslator, translator);
                        }

                        // Answers starts empty and the second query fills it. Each answer's
                        // MatchingTileIds is filled later by GetProductListTileAnswerMappings.
                        question.Answers = new List<ProductListAnswer>();
                        questions.Add(question);
                    }
                }

                // Then fetch the answers to those questions
                cmd.CommandText = @"
                            select qa.QuestionID, a.AnswerID, a.DisplayName, a.BackendName, a.AnswerOrder, a.InfoLinkURL, a.HelpText, a.HelpImage
                            from ProductListQuestionsToAnswers qa
                            inner join ProductListAnswers a on a.AnswerID  = qa.AnswerID
                            where qa.ProductListID = @ProductListID
                            order by a.AnswerOrder
                            ";

                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Each row searches the question list linearly, so cost grows with
                        // questions times answer rows. Rows whose question was not loaded by the
                        // first query are dropped. Rows arrive in AnswerOrder, so each question's
                        // Answers list ends up in that order.
                        ProductListQuestion currentQuestion = questions.FirstOrDefault(x => x.ID == DBFactory.GetGUID(localDataProviderType, reader[0]));

                        if (currentQuestion != null)
                        {
                            Guid id = DBFactory.GetGUID(localDataProviderType, reader[1]); //Guaranteed to be non-null.

                            var answer = new ProductListAnswer
                            {
                                ID = id, //Guaranteed to be non-null
                                DisplayName = Translate(reader.GetString(2), TranslationTables.ProductListAnswers, id.ToString(), "DisplayName", enableTranslator, translator), //Guaranteed to be non-null
                                BackendName = reader.GetString(3), //Guaranteed to be non-null
                                DisplayOrder = reader.GetInt32(4), //Guaranteed to be non-null
                            };

                            // InfoLinkURL, HelpText and HelpImage are assigned only for non-NULL
                            // columns and stay unset otherwise.
                            if (!reader.IsDBNull(5))
                            {
                                answer.InfoLinkURL = Translate(reader.GetString(5), TranslationTables.ProductListTiles, id.ToString(), "InfoLinkURL", enableTranslator, translator);
                            }

                            if (!reader.IsDBNull(6))
                            {
                                answer.HelpText = Translate(reader.GetString(6), TranslationTables.ProductListAnswers, id.ToString(), "HelpText", enableTranslator, translator);
                            }

                            if (!reader.IsDBNull(7))
                            {
                                answer.HelpImage = Translate(reader.GetString(7), TranslationTables.ProductListAnswers, id.ToString(), "HelpImage", enableTranslator, translator);
                            }

                            // Starts empty so GetProductListTileAnswerMappings can add tile IDs
                            // without a null check.
                            answer.MatchingTileIds = new List<int>();

                            currentQuestion.Answers.Add(answer);
                        }
                    }
                }
            }

            return questions;
        }

        /// <summary>
        /// Retrieves all the ProductListTiles (without the Window Set mappings or the window set information) given a product list.
        /// </summary>
        /// <param name="pplusConn">DB Connection.</param>
        /// <param name="currentBrandID"></param>
        /// <param name="configuratorImagesRelativePath">Relative path for configurator tile images</param>
        /// <param name="enableTranslator"></param>
        /// <param name="translator"></param>
        /// <param name="schemaVersion"></param>
        /// <returns></returns>
        private static List<ProductListTile> GetProductListTiles(IDbConnection pplusConn, DataProviderType? localDataProviderType, int productListID, int currentBrandID, string configuratorImagesRelativePath, bool enableTranslator, Translator translator, DBSchemaVersions schemaVersion)
        {
            // toReturn keeps the reader's row order, and idMap lets the window-set query find a
            // tile by ID directly. A repeated tile ID from the first query would make idMap.Add
            // throw.
            List<ProductListTile> toReturn = new List<ProductListTile>();
            Dictionary<int, ProductListTile> idMap = new Dictionary<int, ProductListTile>();
            ProductListTile current;

            using (IDbCommand query = pplusConn.CreateCommand())
            {
                // No backend name is passed, so every tile of the list is selected and only
                // @productListID is bound. The window-set query below reuses that parameter.
                BuildProductListTileCommand(query, localDataProviderType, schemaVersion, productListID, null);

                using (IDataReader reader = query.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        current = GetProductListTileFromReader(reader, currentBrandID, configuratorImagesRelativePath, enableTranslator, translator);
                        // Each tile starts with WindowSetIds still null; the second query fills
                        // it.
                        toReturn.Add(current);
                        idMap.Add(current.Id, current);
                    }
                }

                // The inner join to WindowSets drops links whose window set row does not exist.
                query.CommandText = "select tw.ProductListTileID, tw.WindowSetID from ProductListTilesToWindowSets tw inner join WindowSets w on tw.WindowSetID = w.WindowSetID where tw.ProductListTileID in (select tl.ProductListTileID from ProductListTileToProductList tl where tl.ProductListID = @productListID)";

                using (IDataReader reader = query.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var windowSetId = reader.GetInt32(1);
                        // Window-set links for tiles the first query did not return are ignored.
                        if (idMap.TryGetValue(reader.GetInt32(0), out current))
                        {
                            if (current.WindowSetIds == null)
                            {
                                current.WindowSetIds = new List<int>();
                            }

                            current.WindowSetIds.Add(windowSetId);
                        }
                    }
                }
            }

            // Tiles without a window set are removed, so each returned tile has at least one
            // WindowSetIds entry. Tiles 1, 2 and 3 with links only for 1 and 3 come back as [1,
            // 3].
            toReturn.RemoveAll(x => x.WindowSetIds == null || x.WindowSetIds.Count == 0);

            return toReturn;
        }

        /// <summary>
        /// Note: ProductList Tile has the potential of not being filled out with window sets.
        /// </summary>
        /// <param name="pplusConn"></param>
        /// <param name="productListID"></param>
        /// <param name="productListTileBackendName"></param>
        /// <param name="currentBrandID"></param>
        /// <param name="configuratorImagesRelativePath"></param>
        /// <param name="enableTranslator"></param>
        /// <param name="translator"></param>
        /// <param name="schemaVersion"></param>
        /// <returns></returns>
        private static ProductListTile GetProductListTile(IDbConnection pplusConn, DataProviderType? localDataProviderType, int productListID, string productListTileBackendName, int currentBrandID, string configuratorImagesRelativePath, bool enableTranslator, Translator translator, DBSchemaVersions schemaVersion)
        {
            // Unlike the list method, this returns null when no tile matches, and it keeps a tile
            // that has no window sets, giving it an empty list.
            ProductListTile tile = null;

            using (IDbCommand query = pplusConn.CreateCommand())
            {
                BuildProductListTileCommand(query, localDataProviderType, schemaVersion, productListID, productListTileBackendName);

                using (IDataReader reader = query.ExecuteReader())
                {
                    // Only the first row is read. If several tiles in the list share the backend
                    // name, which one is returned depends on the database's row order.
                    if (reader.Read())
                    {
                        tile = GetProductListTileFromReader(reader, currentBrandID, configuratorImagesRelativePath, enableTranslator, translator);
                    }
                }

                if (tile != null)
                {
                    query.CommandText = "select tw.WindowSetID from ProductListTilesToWindowSets tw inner join WindowSets w on tw.WindowSetID = w.WindowSetID WHERE tw.ProductListTileID = @tileId";
                    // The tile query's parameters are cleared so that @tileId is the only one
                    // bound.
                    query.Parameters.Clear();
                    DBFactory.AddParameterInt32(query, "@tileId", tile.Id);

                    using (IDataReader reader = query.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var windowSetId = reader.GetInt32(0);
                            if (tile.WindowSetIds == null)
                            {
                                tile.WindowSetIds = new List<int>();
                            }

                            tile.WindowSetIds.Add(windowSetId);
                        }
                    }

                    // Ensures that any returned tile has a non-null WindowSetIds, even when it is
                    // empty.
                    if (tile.WindowSetIds == null)
                    {
                        tile.WindowSetIds = new List<int>();
                    }
                }
            }

            return tile;
        }

        /// <summary>
        /// Builds a query that returns a ProductListTile
        /// </summary>
        /// <param name="command"></param>
        /// <param name="productListID"></param>
        /// <param name="productListTileBackendName"></param>
        private static void BuildProductListTileCommand(IDbCommand command, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int productListID, string productListTileBackendName)
        {
            // A null backend name selects all tiles of the list. Any other value, including an
            // empty string, adds an equality filter.
            var filtered = productListTileBackendName != null;
            // Clearing first lets the same command be rebuilt without duplicate parameters.
            command.Parameters.Clear();
            DBFactory.AddParameterInt32(command, "@productListID", productListID);
            if (filtered)
            {
                // From Version102 the name is bound as a Unicode string, before that as an ANSI
                // string, both with size 50.
                if (schemaVersion >= DBSchemaVersions.Version102)
                {
                    DBFactory.AddParameterUnicodeString(command, "@productListTileBackendName", productListTileBackendName, 50, false);
                }
                else
                {
                    DBFactory.AddParameterAnsiString(command, "@productListTileBackendName", productListTileBackendName, 50, false);
                }
            }

            StringBuilder sb = new StringBuilder();
            // This column order is the order GetProductListTileFromReader reads by index 0 through
            // 8; changing one requires changing the other.
            sb.Append("SELECT t.ID, t.BackendName, t.DisplayName, t.ImageLocation, t.Header, t.Description, t.InfoLinkURL, t.DisplayOrder as GeneralDisplayOrder");

            // 3015.1.0 features per product list display order for tiles
            if (schemaVersion >= DBSchemaVersions.Version109)
            {
                sb.Append(", tl.DisplayOrder as ListSpecificDisplayOrder");
            }
            else
            {
                // On older schemas a NULL placeholder keeps column 8 present, and the reader then
                // turns it into Int32.MaxValue.
                sb.Append(", NULL as ListSpecificDisplayOrder");
            }

            sb.Append(" FROM ProductListTiles t");
            sb.AppendWithNoLock(localDataProviderType);

            sb.Append(" INNER JOIN ProductListTileToProductList tl");
            sb.AppendWithNoLock(localDataProviderType).Append(" ON tl.ProductListTileID = t.ID");

            sb.Append(" WHERE tl.ProductListID = @productListID");

            if (filtered)
            {
                // The backend-name match is an extra AND, so results are still limited to tiles
                // linked to this product list.
                sb.Append(" AND t.BackendName = @productListTileBackendName");
            }

            command.CommandText = sb.ToString();
            command.CommandType = CommandType.Text;
        }

        /// <summary>
        /// Fills a ProductListTile form a data reader
        /// </summary>
        /// <param name="reader">position at a row containing the result from BuildProductListTileCommand</param>
        /// <param name="currentBrandID">The brand</param>
        /// <param name="configuratorImagesRelativePath"></param>
        /// <param name="enableTranslator">Whether to translate the result</param>
        /// <param name="translator">The translator to use</param>
        /// <returns></returns>
        private static ProductListTile GetProductListTileFromReader(IDataReader reader, int currentBrandID, string configuratorImagesRelativePath, bool enableTranslator, Translator translator)
        {
            // Columns are read by position through Convert and ToString, so the provider need not
            // return exact Int32 or string types.
            int pklTileID = Convert.ToInt32(reader[0]);
            string pklTileStrID = pklTileID.ToString();

            string backendName = reader[1].ToString();
            // The display name is always passed to Translate. The optional text columns are
            // translated only when not NULL and stay null otherwise. Each Translate call uses the
            // tile ID as text together with the column name.
            string displayName = Translate(reader[2].ToString(), TranslationTables.ProductListTiles, pklTileStrID, "DisplayName", enableTranslator, translator);
            string imageLocation = null;
            if (reader[3] != DBNull.Value)
            {
                imageLocation = Translate(reader[3].ToString(), TranslationTables.ProductListTiles, pklTileStrID, "ImageLocation", enableTranslator, translator);
            }

            string header = null;
            if (reader[4] != DBNull.Value)
            {
                header = Translate(reader[4].ToString(), TranslationTables.ProductListTiles, pklTileStrID, "Header", enableTranslator, translator);
            }

            string description = null;
            if (reader[5] != DBNull.Value)
            {
                description = Translate(reader[5].ToString(), TranslationTables.ProductListTiles, pklTileStrID, "Description", enableTranslator, translator);
            }

            string infoLinkUrl = null;
            if (reader[6] != DBNull.Value)
            {
                infoLinkUrl = Translate(reader[6].ToString(), TranslationTables.ProductListTiles, pklTileStrID, "InfoLinkURL", enableTranslator, translator);
            }

            // A missing display order becomes Int32.MaxValue rather than 0, so such a tile
            // compares greater than any tile that has a set order.
            int generalDisplayOrder = Int32.MaxValue;
            if (reader[7] != DBNull.Value)
            {
                generalDisplayOrder = Convert.ToInt32(reader[7]);
            }

            int listSpecificDisplayOrder = Int32.MaxValue;
            if (reader[8] != DBNull.Value)
            {
                listSpecificDisplayOrder = Convert.ToInt32(reader[8]);
            }

            return new ProductListTile
            {
                BrandId = currentBrandID,
                Id = pklTileID,
                BackendName = backendName,
                DisplayName = displayName,
                ImageLocation = imageLocation,
                Header = header,
                Description = description,
                InfoLinkURL = infoLinkUrl,
                GeneralDisplayOrder = generalDisplayOrder,
                ListSpecificDisplayOrder = listSpecificDisplayOrder,
                ConfiguratorImagesRelativePath = configuratorImagesRelativePath
            };
        }

        /// <summary>
        /// Using a select from a product filtering table, determine a list of records to hide or never show.
        /// </summary>
        /// <param name="client"></param>
        /// <param name="user"></param>
        /// <param name="connection"></param>
        /// <param name="schemaVersion"></param>
        /// <param name="providerType"></param>
        /// <param name="tableName"></param>
        /// <param name="columnName"></param>
        /// <returns></returns>
        private static HashSet<int> GetRecordsHiddenByProductFilters(ClientInfo client, clsUser user, WebConfiguratorContext currentContext, OnDemandConnection connection, DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, string tableName, string columnName)
        {
            // The cached set is wrapped in a new HashSet, so changes by the caller go to a copy
            // rather than to the set RunCachedLookup returned. The key combines table name,
            // client, user and context.
            return new HashSet<int>(RunCachedLookup<HashSet<int>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductFilters, CreateProductFilteringCacheKey(tableName, client, user, currentContext),
                () =>
                {
                    var matchingFilters = GetMatchingProductFilters(client, user, currentContext, connection, schemaVersion, providerType, cache, cacheSettings);

                    // If no filter matches, or every match has Item2 set, nothing can be hidden
                    // and no query runs.
                    if (matchingFilters.Count == 0 || matchingFilters.All(x => x.Item2))
                    {
                        return new HashSet<int>();
                    }

                    var itemsHiddenByRules = new HashSet<int>();
                    var itemsToNeverHide = new HashSet<int>();

                    using (var cmd = connection.Connection.CreateCommand())
                    {
                        var sb = new StringBuilder();

                        // tableName and columnName go straight into the SQL text. The selected
                        // column must hold integers, since it is read with GetInt32(0).
                        sb.Append("select ").Append(columnName).Append(" from ").Append(tableName);
                        sb.AppendWithNoLock(providerType).Append(" where ProductFilterID = @ProductFilterID");

                        cmd.CommandText = sb.ToString();

                        // Runs one query per matching filter, reusing the command and rebinding
                        // @ProductFilterID each time.
                        foreach (var filter in matchingFilters)
                        {
                            // Filters with Item2 true add their records to the never-hide set; all
                            // others add to the hidden set.
                            var currentSet = filter.Item2 ? itemsToNeverHide : itemsHiddenByRules;

                            cmd.Parameters.Clear();
                            DBFactory.AddParameterInt32(cmd, "@ProductFilterID", filter.Item1);

                            using (IDataReader reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    currentSet.Add(reader.GetInt32(0));
                                }
                            }
                        }
                    }

                    // Never-hide wins over hide, whatever the filter order. Hidden {1, 2, 3} with
                    // never-hide {2, 5} gives {1, 3}.
                    itemsHiddenByRules.ExceptWith(itemsToNeverHide);

                    return itemsHiddenByRules;
                }));
        }

        /// <summary>
        /// A consistent way to generate caching keys for product filtering
        /// </summary>
        /// <param name="table"></param>
        /// <param name="client"></param>
        /// <param name="user"></param>
        /// <param name="currentContext"></param>
        /// <returns></returns>
        private static string CreateProductFilteringCacheKey(string table, ClientInfo client, clsUser user, WebConfiguratorContext currentContext)
        {
            // A missing client or user becomes a null entry, which string.Join writes as empty
            // text. Table T with no client, user 42 and context 1 gives T, an empty part, 42 and
            // 1, joined by KeySeparator.
            return string.Join(KeySeparator, table, client != null ? client.ClientID.ToString() : null, user != null ? user.UserID.ToString() : null, ((int)currentContext).ToString());
        }

        /// <summary>
        /// Returns a list of all ProductFilters that match a given user and client
        /// </summary>
        /// <returns>Item1, Id; Item2, HideWhenFalse</returns>
        internal static List<Tuple<int, bool>> GetMatchingProductFilters(ClientInfo client, clsUser user, WebConfiguratorContext currentContext, OnDemandConnection connection, DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Uses the fixed prefix ProductFilters for the key, and returns a new list so callers
            // do not share the list returned by the lookup.
            return new List<Tuple<int, bool>>(RunCachedLookup<List<Tuple<int, bool>>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductFilters, CreateProductFilteringCacheKey("ProductFilters", client, user, currentContext),
                () =>
                {
                    return GetMatchingProductFiltersImplementation(client, user, currentContext, connection, schemaVersion, providerType, cache, cacheSettings);
                }));
        }

        /// <summary>
        /// Returns a list of all ProductFilters that match a given user and client
        /// </summary>
        /// <returns>Item1, Id; Item2, InverseFilter</returns>
        private static List<Tuple<int, bool>> GetMatchingProductFiltersImplementation(ClientInfo client, clsUser user, WebConfiguratorContext currentContext, OnDemandConnection connection, DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Tuple items are filter ID, client grouping ID, security setting name, context and
            // inverse flag.
            var allFilters = new List<Tuple<int, int?, string, WebConfiguratorContext?, bool>>();

            using (var cmd = connection.Connection.CreateCommand())
            {
                // Fetch all the mappings
                var sb = new StringBuilder("select ID, PKClientGroupingID");

                // Selecting NULL for the newer columns keeps reader indexes 2 to 4 present on
                // every schema.
                if (schemaVersion < DBSchemaVersions.Version107) //Since ProductFiltering was not supported prior to 3012.0.0, return NULL for newly added columns.
                {
                    sb.Append(", NULL as SecuritySettingName, NULL as ConfiguratorContext, NULL as FilterDirection");
                }
                else
                {
                    sb.Append(", SecuritySettingName, ConfiguratorContext, FilterDirection");
                }

                sb.Append(" from ProductFilters");
                sb.AppendWithNoLock(providerType);


                cmd.CommandText = sb.ToString();

                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var productFilterId = reader.GetInt32(0);

                        var pkClientGroupingId = reader.IsDBNull(1) ? (int?)null : reader.GetInt32(1);

                        var securitySetting = reader.IsDBNull(2) ? null : reader.GetString(2);

                        // A NULL context means the filter applies in any context; otherwise the
                        // stored number is converted to int and cast to the enum.
                        var context = reader.IsDBNull(3) ? null : (WebConfiguratorContext?)Convert.ToInt32(reader[3]);

                        // A NULL FilterDirection counts as false, so the filter is treated as a
                        // normal one.
                        var inverseFilter = !reader.IsDBNull(4) && Convert.ToBoolean(reader[4]);

                        allFilters.Add(new Tuple<int, int?, string, WebConfiguratorContext?, bool>(productFilterId, pkClientGroupingId,
                            securitySetting, context, inverseFilter));
                    }
                }
            }

            // Client groupings are loaded at most once, and only when some filter has a grouping
            // ID; filters without one never need the set.
            var availableClientGroupings = (HashSet<int>)null;
            var matchingFilters = new List<Tuple<int, bool>>();

            foreach (var filter in allFilters)
            {
                // Figure out if it matches
                if (filter.Item2.HasValue && availableClientGroupings == null)
                {
                    availableClientGroupings = GetClientGroupingIds(connection.Connection, providerType, client, schemaVersion, cache, cacheSettings);
                }

                if (DoesProductFilterMatch(client, user, currentContext, filter.Item2, filter.Item3, filter.Item4, availableClientGroupings))
                {
                    matchingFilters.Add(new Tuple<int, bool>(filter.Item1, filter.Item5));
                }
            }

            return matchingFilters;
        }

        /// <summary>
        /// Check to see if a productfilter matches
        /// </summary>
        /// <param name="client"></param>
        /// <param name="user"></param>
        /// <param name="currentContext"></param>
        /// <param name="clientGroupingID"></param>
        /// <param name="securitySettingName"></param>
        /// <param name="filterContext"></param>
        /// <param name="matchingClientGroupingIds"></param>
        /// <returns></returns>
        private static bool DoesProductFilterMatch(ClientInfo client, clsUser user, WebConfiguratorContext currentContext, int? clientGroupingID, string securitySettingName, WebConfiguratorContext? filterContext, HashSet<int> matchingClientGroupingIds)
        {
            // Check context first
            if (filterContext.HasValue && filterContext != currentContext)
            {
                // A filter with no context matches every context.
                return false;
            }

            // The caller loads the grouping set before checking any filter whose grouping ID has a
            // value, so this lookup only runs after that load.
            if (clientGroupingID.HasValue && !matchingClientGroupingIds.Contains(clientGroupingID.Value))
            {
                return false;
            }

            // A filter that names a setting never matches an anonymous caller.
            if (securitySettingName != null)
            {
                // If the filter references a security setting the user must be logged in and have that security setting
                if (user == null || !user.ValidateSecurity(securitySettingName))
                {
                    return false;
                }
            }

            // All of the conditions the filter sets must hold, so a filter with no context,
            // grouping or setting matches every caller.
            return true;
        }

        internal static Dictionary<int, AttributesTableFormat> GetAttributeTableFormats(IDbConnection connection, AttributesTableType attributesTableType, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Cached per table type name only; the schema version is not part of the key.
            return RunCachedLookup<Dictionary<int, AttributesTableFormat>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.AttributeTableFormat, attributesTableType.ToString(),
                () =>
                {
                    return GetAttributeTableFormatsImplementation(connection, attributesTableType, schemaVersion);
                });
        }
    }
}
