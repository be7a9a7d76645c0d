/*
 * Looks up prices and attribute values keyed by width and height from the dimpricing and
 * DimAttrPricing tables, and reads attribute, question-filtering and attribute-pricing data
 * through cached DataAccessStatic helpers. For dimensions, a Shared method takes m_oLocker and
 * asks DataAccessStatic.DetermineRoundingOrderOfPrecedence for an ordered list of round types,
 * then calls the matching Single method once per type until one finds a row. Each Single method
 * builds one SQL statement whose shape depends on the provider (TOP 1, LIMIT 1, placeholders or
 * inlined numbers) and on m_eCurrentSchemaVersion (price book, business segment, product-group
 * quote window, effective date). Every statement uses positional "?" markers, so parameters must
 * be added in the same order their markers appear in the text. The cached lookups pass
 * DataAccessStatic.RunCachedLookup a key joined with "\0||\0" and a factory that works on the
 * shared connection pplusConn, most of them under m_oLocker.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using TormeVex;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.Data
{
    public partial class LocalDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Passes the given rounding preference on to the fuller overload with price book 0.
        /// </summary>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, 0);
        }
        /// <summary>
        /// Uses RoundFirst.FIT as the rounding preference and passes the price book and business
        /// segment through unchanged.
        /// </summary>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.FIT, priceBook, bizSegment);
        }
        /// <summary>
        /// Uses RoundFirst.FIT and keeps the caller's price book.
        /// </summary>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.FIT, priceBook);
        }
        /// <summary>
        /// Uses RoundFirst.FIT with price book 0, so only rows with no book, or with book 0, can
        /// match once the schema filters by price book.
        /// </summary>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.FIT, 0);
        }

        /// <summary>
        /// Runs one dimpricing query for a single round type and returns the price of the first
        /// row, or null when no row matches. ReturnCode is set to RoundType only on a hit and is
        /// left unchanged on a miss, which lets the caller tell which round type produced the
        /// price. PriceCode must not be null, because Trim is called on it.
        /// </summary>
        private float? LookupPricingDimSingle<T>(string PriceCode, string PriceGroup, T Width, T Height, PricingReturnCodes RoundType, int priceBook, string bizSegment, bool ByHeight, ref PricingReturnCodes ReturnCode)
        {
            using (IDbCommand tempSql = DBFactory.GetCommand(m_ProviderType))
            {
                //get command for lookup 
                string strSQL = m_ProviderType == DataProviderType.MSSQL ? "SELECT TOP 1 price FROM dimpricing" : "SELECT price FROM dimpricing";

                // The join to productgroups exists only for this schema level, and the quote-date
                // filters and ordering added later refer to it through the pg alias.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_07)
                {
                    strSQL += " LEFT OUTER JOIN productgroups pg ON pg.id = dimpricing.ProdGroupID";
                }
                string width_op;
                string height_op;
                // The comparison operators for width and height come from the round type, so one
                // template serves every rounding mode.
                DataAccessStatic.GetRoundTypeOperators(RoundType, out width_op, out height_op);
                // Placeholders are used only when T is float and the provider is not MySQL. In
                // every other case the numbers are written into the SQL text.
                bool queryWithVariables = Width is float && !(m_ProviderType == DataProviderType.MySQL);
                string strWidth;
                string strHeight;
                
                if (queryWithVariables)
                {
                    strWidth = "?";
                    strHeight = "?";
                }
                else
                {
                    //these have to be converted to strings properly.  Voodoo magical SQL tricks dont work.
                    strWidth = Convert.ToSingle(Width).ToString("r", CultureInfo.InvariantCulture);
                    strHeight = Convert.ToSingle(Height).ToString("r", CultureInfo.InvariantCulture);
                }
                // Marker order here is price code, group, then width and height when placeholders
                // are used. The Parameters.Add calls below follow that order.
                strSQL += " where pricecode = ? and groupid = ? and width " + width_op + " " +
                    strWidth +
                    " and height " + height_op + " " +
                    strHeight +
                    " ";

                // An empty or whitespace-only price code is bound as DBNull.Value instead of as
                // text.
                if (PriceCode.Trim() == String.Empty)
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", DBNull.Value));
                else
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", PriceCode));
                tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@GroupID", PriceGroup));
                if (queryWithVariables)
                {
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height", Height));
                }
                // Rows with a null or zero PriceBook match whatever book is requested, so
                // priceBook 0 limits results to those book-independent rows.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_01)
                {
                    // Add PriceBook
                    strSQL += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = ?) ";
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceBookID", priceBook));
                }

                string strOrderBy = string.Empty;

                // With NOROUND there is no dimension ordering at all; for other round types
                // ByHeight decides whether height or width sorts first.
                if (RoundType != PricingReturnCodes.NOROUND)
                {
                    strOrderBy = ByHeight ? "Height,Width" : "Width,Height";
                }

                // A row with an empty or null BizSegment matches any requested segment. A null
                // bizSegment is bound as an empty string, so it matches only those generic rows.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_07)
                {
                    // Add biz segment
                    strSQL += " and (BizSegment = ? or BizSegment = '' or BizSegment is null)";
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@BizSegment", bizSegment ?? string.Empty));

                    strSQL += " and (EffectiveDate <= ? or EffectiveDate is null)" +
                                " and (pg.StartQuoteDate <= ? or pg.StartQuoteDate is null)" +
                                " and (pg.StopQuoteDate >= ? or pg.StopQuoteDate is null) ";

                    // A comma is needed only if a dimension ordering came before, since with
                    // NOROUND the date columns start the list.
                    if (!String.IsNullOrEmpty(strOrderBy))
                    {
                        strOrderBy += ",";
                    }
                    strOrderBy += "pg.StartQuoteDate DESC, EffectiveDate DESC";

                    // Add effective date
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));

                    // Add quote effective date
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StartQuoteDate", EffectiveOrCurrentDate));
                    // All three date markers get the same EffectiveOrCurrentDate, so a row needs
                    // an effective date on or before it and a product group whose quote window
                    // contains it.
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StopQuoteDate", EffectiveOrCurrentDate));
                }
                else if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_2_00_00_00)
                {
                    // Add effective date
                    strSQL += " and (EffectiveDate <= ? or EffectiveDate is null) ";
                    // The same comma rule as above, for schemas that have EffectiveDate but no
                    // product-group join.
                    if (!String.IsNullOrEmpty(strOrderBy))
                    {
                        strOrderBy += ",";
                    }
                    strOrderBy += "EffectiveDate DESC";

                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));
                }

                if (!string.IsNullOrEmpty(strOrderBy))
                {
                    // Among equal dimensions, the newest effective date sorts first, and on the
                    // newest schema the latest quote start date sorts before it.
                    strSQL += " ORDER BY " + strOrderBy;
                }

                // MySql Limit data to first row
                if (m_ProviderType == DataProviderType.MySQL)
                {
                    // LIMIT must come after ORDER BY, which is why it is appended last.
                    strSQL += " LIMIT 1";
                }

                tempSql.CommandText = strSQL;
                tempSql.Connection = pplusConn;
                tempSql.CommandType = CommandType.Text;

                // Only the first row is read, so the ORDER BY above alone decides which price wins
                // when several rows qualify.
                using (IDataReader oResults = tempSql.ExecuteReader())
                {
                    if (oResults.Read())
                    {
                        // The price column is read as a double and narrowed to float.
                        float retVal = (float)oResults.GetDouble(0);
                        ReturnCode = RoundType;
                        return retVal;
                    }
                    else
                    {
                        // Returning null rather than a sentinel price lets LookupPricingDimShared
                        // go on to the next round type.
                        return null;
                    }
                }
            }
        }

        /// <summary>
        /// Tries each round type in the order DataAccessStatic.DetermineRoundingOrderOfPrecedence
        /// gives and returns the first price found. When none matches it returns 999999f with
        /// ReturnCode still FIT. The whole search runs under m_oLocker, so the queries on pplusConn
        /// run one after another.
        /// </summary>
        private float LookupPricingDimShared<T>(string PriceCode, string PriceGroup, T Width, T Height, out PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingDimShared");

                bool searchByHeight;
                PricingReturnCodes[] roundTypesToSearch;
                // The same call also says whether dimension ordering should put height before
                // width, and that flag goes to every single lookup.
                DataAccessStatic.DetermineRoundingOrderOfPrecedence(roundFirst, out roundTypesToSearch, out searchByHeight);

                //iterate through roundtypes
                ReturnCode = PricingReturnCodes.FIT;
                // ReturnCode is set to FIT beforehand, since LookupPricingDimSingle only writes it
                // on a hit.
                float? retVal = null;

                foreach (PricingReturnCodes roundType in roundTypesToSearch)
                {
                    // For example, if the list holds two round types and the first finds no row
                    // while the second finds 12.0, the loop stops there and returns 12.0 with
                    // ReturnCode set to the second type.
                    retVal = LookupPricingDimSingle(PriceCode, PriceGroup, Width, Height, roundType, priceBook, bizSegment, searchByHeight, ref ReturnCode);

                    if (retVal != null)
                    {
                        break;
                    }
                }

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                // 999999f is the value returned when no round type found a row.
                return retVal.HasValue ? retVal.Value : 999999f;
            }
        }

        /// <summary>
        /// Finds the row with the smallest TotalWidthAndHeight whose width, height and total are
        /// each at least the requested values, and returns its price with ReturnCode
        /// UPWITHBESTFITMATCH. It returns null and leaves ReturnCode alone when nothing qualifies.
        /// TotalDimensions comes from the caller, and unlike LookupPricingDimSingle, width and
        /// height here are always bound as parameters, whatever the provider or T.
        /// </summary>
        private float? LookupPricingDimBestFitMatch<T>(string PriceCode, string PriceGroup, T Width, T Height, float TotalDimensions, int priceBook, string bizSegment, ref PricingReturnCodes ReturnCode)
        {
            using (IDbCommand tempSql = DBFactory.GetCommand(m_ProviderType))
            {
                //get command for lookup 
                string strSQL = "select ";

                // Only MSSQL gets TOP 1 here, MySQL gets LIMIT 1 at the end, and for other
                // providers only the first row returned is read.
                if (m_ProviderType == DataProviderType.MSSQL)                
                    strSQL += "TOP 1 ";

                strSQL += "price ";
                strSQL += "from dimpricing ";

                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_07)
                {
                    strSQL += "left outer join productgroups pg on pg.id = dimpricing.ProdGroupID ";
                }

                // The five markers are bound right below in this order: price code, group, width,
                // height, total.
                strSQL += "where pricecode = ? and groupid = ? and width >= ? and height >= ? and TotalWidthAndHeight >= ? " ;

                if (PriceCode.Trim() == String.Empty)
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", DBNull.Value));
                else
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", PriceCode));
                tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@GroupID", PriceGroup));
                // For example, a 30 by 40 request with total 70 matches rows (32, 40, 72) and (30,
                // 45, 75). Ordering by total picks the 72 row.
                tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height",Height));
                tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@TotalWidthAndHeight", TotalDimensions));

                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_01)
                {
                    // Add PriceBook
                    strSQL += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = ?) ";
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceBookID", priceBook));
                }

                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_07)
                {
                    // Add biz segment
                    strSQL += " and (BizSegment = ? or BizSegment = '' or BizSegment is null)";
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@BizSegment", bizSegment ?? string.Empty));

                    strSQL += " and (EffectiveDate <= ? or EffectiveDate is null)" +
                                " and (pg.StartQuoteDate <= ? or pg.StartQuoteDate is null)" +
                                " and (pg.StopQuoteDate >= ? or pg.StopQuoteDate is null) ";

                    // Ascending total comes first, so the tightest fit wins, and quote start and
                    // effective date only break ties between equal totals.
                    strSQL += " order by TotalWidthAndHeight, pg.StartQuoteDate DESC, EffectiveDate DESC";

                    // Add effective date
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));

                    // Add quote effective date
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StartQuoteDate", EffectiveOrCurrentDate));
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StopQuoteDate", EffectiveOrCurrentDate));
                }
                else if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_2_00_00_00)
                {
                    // Add effective date
                    strSQL += " and (EffectiveDate <= ? or EffectiveDate is null) ";

                    strSQL += " order by TotalWidthAndHeight ASC, EffectiveDate DESC";

                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));
                }
                else
                {
                    // Schemas older than the effective-date level still order by total, so the
                    // best fit is still chosen.
                    strSQL += "order by TotalWidthAndHeight ASC";
                }                

                // MySql Limit data to first row
                if (m_ProviderType == DataProviderType.MySQL)
                {
                    strSQL += " LIMIT 1";
                }                

                // Run command
                tempSql.CommandText = strSQL;
                tempSql.Connection = pplusConn;
                tempSql.CommandType = CommandType.Text;

                using (IDataReader oResults = tempSql.ExecuteReader())
                {
                    if (oResults.Read())
                    {
                        float retVal = (float)oResults.GetDouble(0);
                        // The return code marks the price as a best-fit match rather than one of
                        // the rounding codes.
                        ReturnCode = PricingReturnCodes.UPWITHBESTFITMATCH;
                        return retVal;
                    }
                    else
                    {
                        return null;
                    }
                }
            }
        }

        /// <summary>
        /// Passes false for translation, so the attribute value is returned as stored.
        /// </summary>
        private string LookupDimAttrShared<T>(string Code, string Group, T Width, T Height, out PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool CheckForLimitation, ref bool IsLimitation)
        {
            return LookupDimAttrShared<T>(Code, Group, Width, Height, out ReturnCode, roundFirst, bizSegment, CheckForLimitation, ref IsLimitation, false);
        }

        /// <summary>
        /// Tries each round type in precedence order and returns the first attribute value found,
        /// or an empty string when there is none. The loop ends at the first lookup that moves
        /// ReturnCode off FIT, and only that value is translated when IsMessageNeedToTranslate is
        /// set. IsLimitation is written only by lookups that read a row with CheckForLimitation
        /// set.
        /// </summary>
        private string LookupDimAttrShared<T>(string Code, string Group, T Width, T Height, out PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool CheckForLimitation, ref bool IsLimitation, bool IsMessageNeedToTranslate)
        {
            // Added lock here to overcome the issue-(connection object is getting closed or disposed by one thread when another thread is using it),
            // this was occuring when configurator is opened first time
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupDimAttrShared");

                // ReturnCode is set before the loop because the loop's exit test reads it after
                // each lookup.
                ReturnCode = PricingReturnCodes.FIT;

                bool searchByHeight;
                PricingReturnCodes[] roundTypesToSearch;
                DataAccessStatic.DetermineRoundingOrderOfPrecedence(roundFirst, out roundTypesToSearch, out searchByHeight);

                string retval = null;
                // thisGuid is shared across the loop by ref, so after the break it holds the row
                // ID from the lookup that produced retval.
                var thisGuid = Guid.Empty;
                foreach (PricingReturnCodes roundType in roundTypesToSearch)
                {
                    retval = LookupDimAttrSingle(Code, Group, Width, Height, roundType, bizSegment, searchByHeight, ref ReturnCode, CheckForLimitation, ref IsLimitation, ref thisGuid);

                    // LookupDimAttrSingle sets ReturnCode to the round type it searched only when
                    // it finds a value, so this condition is how a match is detected.
                    if (ReturnCode != PricingReturnCodes.FIT)
                    {
                        if (IsMessageNeedToTranslate)
                        {
                            // The translation key is the DimAttrPricing row ID as text, looked up
                            // in the AttrValue column of the DimAttrPricing translation table.
                            retval = TranslateMessage(retval, thisGuid.ToString(), TranslationTables.DimAttrPricing, "AttrValue");
                        }
                        break;
                    }
                }

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                // A null result from every round type becomes an empty string, so callers never
                // get null back.
                return retval ?? string.Empty;
            }
        }

        /// <summary>
        /// Same lookup as the overload below, but the matched row ID goes into a local and is
        /// thrown away.
        /// </summary>
        private string LookupDimAttrSingle<T>(string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, string bizSegment, bool ByHeight, ref PricingReturnCodes ReturnCode, bool CheckForLimitation, ref bool IsLimitation)
        {
            var thisGuid = Guid.Empty;
            return LookupDimAttrSingle(Code, Group, Width, Height, RoundType, bizSegment, ByHeight, ref ReturnCode, CheckForLimitation, ref IsLimitation, ref thisGuid);
        }

        /// <summary>
        /// Looks up one attribute value for a single round type and returns it, or null when no row
        /// matches. The result and the row ID are cached per argument set unless CheckForLimitation
        /// is set. ReturnCode becomes RoundType only when a value is found, and ID is written only
        /// when a row is read or a cached entry exists.
        /// </summary>
        private string LookupDimAttrSingle<T>(string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, string bizSegment, bool ByHeight, ref PricingReturnCodes ReturnCode, bool CheckForLimitation, ref bool IsLimitation, ref Guid ID)
        {
            string strValue = null;
            // The cache key joins every input that affects the query with " | ". Width and Height
            // use ToString, so the current culture shapes their text.
            string thisLookup = Code + " | " + Group + " | " + Width.ToString() + " | " + Height.ToString() + " | " + RoundType.ToString() + " | " + bizSegment + " | " + ByHeight.ToString();

            // Limitation checks always go to the database because the cache keeps only the value
            // and the ID, not the limitation flag.
            if (!CheckForLimitation && m_oDimAttrSingleCache.ContainsKey(thisLookup))
            {
                strValue = m_oDimAttrSingleCache[thisLookup];
                if (m_oDimAttrSingleIDCache.ContainsKey(thisLookup))
                {
                    ID = m_oDimAttrSingleIDCache[thisLookup];
                }
                // A miss is cached too, as null, so the same miss does not hit the database again.
                // It leaves ReturnCode untouched, the same as a miss from the database.
                if (strValue != null)
                {
                    ReturnCode = RoundType;
                }
            }
            else
            {
                using (IDbCommand tempSql = DBFactory.GetCommand(m_ProviderType))
                {
                    //get command for lookup 
                    string strSQL = "SELECT ";

                    if (m_ProviderType == DataProviderType.MSSQL)
                    {
                        strSQL += "TOP 1 ";
                    }

                    // fldDesc is selected only when the caller wants the limitation flag, and it
                    // is read by name further down.
                    if (CheckForLimitation)
                    {
                        strSQL += "AttrValue, fldDesc, DimAttrPricing.ID " +
                                  "FROM DimAttrPricing ";
                    }
                    else
                    {
                        strSQL += "AttrValue, DimAttrPricing.ID " +
                                  "FROM DimAttrPricing ";
                    }

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_07)
                    {
                        strSQL += "LEFT OUTER JOIN productgroups pg ON pg.id = DimAttrPricing.ProdGroupID ";
                    }

                    // Marker order is code, group, optional width and height, then business
                    // segment and dates. There is no price-book filter in this query.
                    strSQL += "WHERE code = ? AND groupid = ? ";
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Code", Code));
                    tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@GroupID", Group));

                    string width_op;
                    string height_op;
                    DataAccessStatic.GetRoundTypeOperators(RoundType, out width_op, out height_op);
                    // As in the pricing lookup, placeholders are used only for float input on
                    // providers other than MySQL. Other input is inlined as round-trip
                    // invariant-culture text.
                    bool queryWithVariables = Width is float && !(m_ProviderType == DataProviderType.MySQL);
                    string strWidth;
                    string strHeight;

                    if (queryWithVariables)
                    {
                        strWidth = "?";
                        strHeight = "?";
                    }
                    else
                    {
                        //these have to be converted to strings properly.  Voodoo magical SQL tricks dont work.
                        strWidth = Convert.ToSingle(Width).ToString("r", CultureInfo.InvariantCulture);
                        strHeight = Convert.ToSingle(Height).ToString("r", CultureInfo.InvariantCulture);
                    }
                    // The round type picks the operators, so one statement template covers every
                    // rounding mode.
                    strSQL += "AND width " + width_op + " " + strWidth + " AND height " + height_op + " " + strHeight + " ";

                    if (queryWithVariables)
                    {
                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height", Height));
                    }

                    // Unlike the pricing query, a dimension ordering is applied for every round
                    // type, NOROUND included, with ByHeight choosing which column sorts first.
                    string roundstrOrderBy = ByHeight ? "Height,Width" : "Width,Height";

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_24_00_00_07)
                    {
                        // Add biz segment
                        strSQL += " and (BizSegment = ? or BizSegment = '' or BizSegment is null) ";
                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@BizSegment", bizSegment ?? string.Empty));

                        strSQL += " and (EffectiveDate <= ? or EffectiveDate is null)" +
                                    " and (pg.StartQuoteDate <= ? or pg.StartQuoteDate is null)" +
                                    " and (pg.StopQuoteDate >= ? or pg.StopQuoteDate is null) ";

                        // Quote start date and effective date only break ties between rows with
                        // equal dimensions, the latest first.
                        roundstrOrderBy += ",pg.StartQuoteDate DESC, EffectiveDate DESC";

                        // Add effective date
                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));

                        // Add quote effective date
                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StartQuoteDate", EffectiveOrCurrentDate));
                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StopQuoteDate", EffectiveOrCurrentDate));
                    }
                    else if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_2_00_00_00)
                    {
                        // Add effective date
                        strSQL += " and (EffectiveDate <= ? or EffectiveDate is null) ";

                        roundstrOrderBy += ",EffectiveDate DESC";

                        tempSql.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));
                    }

                    strSQL += "ORDER BY " + roundstrOrderBy;

                    // MySql Limit data to first row
                    if (m_ProviderType == DataProviderType.MySQL)
                    {
                        strSQL += " LIMIT 1";
                    }

                    // Run command
                    tempSql.CommandText = strSQL;
                    tempSql.Connection = pplusConn;
                    tempSql.CommandType = CommandType.Text;

                    using (IDataReader oResults = tempSql.ExecuteReader())
                    {
                        if (oResults.Read())
                        {
                            strValue = oResults.GetString(0);
                            ReturnCode = RoundType;
                            if (CheckForLimitation)
                            {
                                // IsLimitation becomes true only when fldDesc is exactly
                                // "Limitation". On a miss it keeps the value the caller passed.
                                if (oResults["fldDesc"].ToString() == "Limitation")
                                    IsLimitation = true;
                                else
                                    IsLimitation = false;
                            }
                            // new Guid throws FormatException if the ID column's text is not a
                            // GUID.
                            ID = new Guid(oResults["ID"].ToString());
                        }
                    }
                }

                // Both caches are written together, and only on this path, after the lookup above
                // found the key absent, so Add does not meet an existing key. On a miss, the ID
                // cached is whatever value ID held on entry.
                if (!CheckForLimitation)
                {
                    m_oDimAttrSingleCache.Add(thisLookup, strValue);
                    m_oDimAttrSingleIDCache.Add(thisLookup, ID);
                }
            }

            return strValue;
        }

        /// <summary>
        /// Doubles every single quote so the text can sit inside a SQL string literal, for example
        /// a'b becomes a''b. A null argument throws because Replace is called on it.
        /// </summary>
        private string SafeString(string instr)
        {
            return instr.Replace("'", "''");
        }

        /// <summary>
        /// Returns an attribute dictionary for two attribute values and a group through the
        /// AttributeDictionary cache type. DataAccessStatic.DictionaryToArray and ArrayToDictionary
        /// are passed to RunCachedLookup along with the factory.
        /// </summary>
        public IDictionary<string, string> LookupAttributesByAttr1And2(string Attr1, string Attr2, int GroupID)
        {
            // The key takes in the effective date's Ticks at day precision, so lookups for
            // different days are cached apart while different times on the same day share one key.
            var retVal = DataAccessStatic.RunCachedLookup(
                m_oCache,
                m_oCacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.AttributeDictionary,
                string.Join("\0||\0", Attr1, Attr2, GroupID, EffectiveOrCurrentDate.Date.Ticks.ToString()),
                () =>
                {
                    if (m_bUseRaptorDB)
                    {
                        InitRaptorDB(true);
                    }
                    // The SQL helper runs when RaptorDB is off, or when InitRaptorDB(true) left
                    // the two-attribute table null, so a table that failed to load still gives a
                    // result.
                    if (!m_bUseRaptorDB || m_oAttributeTableTwoAttrKey == null)
                    {
                        // On this path a DateTime.MinValue effective date is replaced with today
                        // before it is passed to the helper.
                        return DataAccessStatic.LookupAttributesByAttr1And2(Attr1, Attr2, GroupID, pplusConn, m_eCurrentSchemaVersion, dtEffectiveDate == DateTime.MinValue ? DateTime.Today : dtEffectiveDate.Date, m_oCache, m_oCacheSettings);
                    }
                    else
                    {
                        return RaptorDataAccessStatic.LookupAttributeByAttribute1And2(m_oAttributeTableTwoAttrKey, m_eRaptorAttributeSchemaVersion, Attr1, Attr2, GroupID.ToString(), EffectiveOrCurrentDate.Date);
                    }
                },
                DataAccessStatic.DictionaryToArray,
                DataAccessStatic.ArrayToDictionary);
            return retVal;
        }

        /// <summary>
        /// Returns one attribute value through the Attribute cache type. Besides the inputs and the
        /// effective day, the key carries the current culture's LCID, so results cached under one
        /// culture are kept apart from another's.
        /// </summary>
        public string LookupAttribute(string Attr1, string Attr2, string Attr3, string Group)
        {
            var retVal = DataAccessStatic.RunCachedLookup(
                m_oCache,
                m_oCacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute,
                string.Join("\0||\0", Attr1, Attr2, Attr3, Group, EffectiveOrCurrentDate.Date.Ticks.ToString(), CultureInfo.CurrentCulture.LCID),
                () => LookupAttributeImplementation(Attr1, Attr2, Attr3, Group));
            return retVal;
        }

        /// <summary>
        /// Reads from the three-attribute RaptorDB table when it is on and loaded, and otherwise
        /// from SQL through DataAccessStatic. Only the SQL path passes its result through
        /// TranslateMessage. Both paths run under m_oLocker, and Group must not be null on the SQL
        /// path because it is trimmed there.
        /// </summary>
        private string LookupAttributeImplementation(string Attr1, string Attr2, string Attr3, string Group)
        {
            if (m_bUseRaptorDB)
            {
                InitRaptorDB(false);
            }

            // InitRaptorDB(false) may leave the table null, and then the SQL path below is used
            // even though RaptorDB is on.
            if (m_bUseRaptorDB && m_oAttributeTableThreeAttrKey != null)
            {
                lock (m_oLocker)
                {
                    return RaptorDataAccessStatic.LookupAttribute(m_oAttributeTableThreeAttrKey, m_eRaptorAttributeSchemaVersion, Attr1, Attr2, Attr3, Group, EffectiveOrCurrentDate.Date);
                }
            }
            else
            {
                lock (m_oLocker)
                {
                    DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupAttributeImplementation");

                    int iGroup;
                    // strValue stays empty when Group, after trimming, is not an integer, and it
                    // still goes to TranslateMessage. The translation key is Group and value
                    // joined by an underscore, so group 12 with value Red gives 12_Red.
                    string strValue = string.Empty;
                    // try parsing the group value
                    if (int.TryParse(Group.Trim(), out iGroup))
                    {
                        strValue = DataAccessStatic.LookupAttributesImplementation(pplusConn, m_ProviderType, CurrentSchemaVersion, Attr1, Attr2, Attr3, iGroup, EffectiveOrCurrentDate.Date, m_oCache, m_oCacheSettings);
                    }
                    DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                    // Translation
                    strValue = TranslateMessage(strValue, string.Format("{0}_{1}", Group, strValue), TranslationTables.AttrValueTranslation, "AttrValueTranslation");
                    return strValue;
                }
            }
        }

        /// <summary>
        /// Keeps each group's table in a dictionary on this instance, filled the first time a group
        /// is asked for and never expired, separate from m_oCache.
        /// </summary>
        [Obsolete("Use LookupQAFilteringTable to get the table data in rows instead of columns")]
        public List<List<string>> LookupFilteringTable(int GroupID)
        {
            List<List<string>> val_rows = null;
            lock (m_oLocker)
            {
                // The dictionary is created lazily and inside the lock, so two first calls cannot
                // both create it.
                if (m_QuestionFilteringLookupTable == null)
                    m_QuestionFilteringLookupTable = new Dictionary<int, List<List<string>>>();

                // A group is fetched only when it is not in the dictionary yet. A stored null also
                // counts as present, so it is returned again without a new fetch.
                bool bLookup = !m_QuestionFilteringLookupTable.TryGetValue(GroupID, out val_rows);

                if (bLookup)
                {
                    // The fetch and the Add happen under the same lock, so a group cannot be added
                    // twice.
                    val_rows = DataAccessStatic.LookupQAFilteringTableLegacy(pplusConn, GroupID, CurrentSchemaVersion, m_oCache, m_oCacheSettings);
                    m_QuestionFilteringLookupTable.Add(GroupID, val_rows);
                }
            }

            return val_rows;
        }

        /// <summary>
        /// Returns the question-filtering table as rows of strings through the Attribute cache
        /// type. The factory queries under m_oLocker with trace calls around it.
        /// </summary>
        public string[][] LookupQAFilteringTable(int groupId)
        {
            // Unlike the other attribute lookups, this key has no effective date, so the cached
            // result is the same whatever the date.
            var result = DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute
                , string.Join("\0||\0", "FullAttributeRecordsStringArray", groupId.ToString()),
                () =>
                {
                    lock (m_oLocker)
                    {
                        DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupQAFilteringTable");
                        string[][] val_rows = DataAccessStatic.LookupQAFilteringTable(pplusConn, groupId, CurrentSchemaVersion, m_oCache, m_oCacheSettings);
                        DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                        return val_rows;
                    }
                });
            return result;
        }

        /// <summary>
        /// Returns the full attribute records for a group, with a cache key that includes the
        /// effective day. The factory queries pplusConn under m_oLocker.
        /// </summary>
        public IReadOnlyList<FullAttributeRecord> GetAttributeRecords(int groupId)
        {
            // The FullAttributeRecords prefix keeps these keys apart from other Attribute cache
            // entries that also start with a group ID.
            var result = DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute
                , string.Join("\0||\0", "FullAttributeRecords", groupId.ToString(), EffectiveOrCurrentDate.Date.Ticks.ToString()),
                () =>
                {
                    lock (m_oLocker)
                    {
                        DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAttributeRecords");
                        List<FullAttributeRecord> retVal = DataAccessStatic.GetAttributeRecords(pplusConn, groupId, EffectiveOrCurrentDate, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
                        DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                        return retVal;
                    }
                });

            return result;
        }

        /// <summary>
        /// Same pattern as GetAttributeRecords, narrowed to one first-attribute value. Its
        /// LookupAttributesByAttr1 key prefix keeps it from sharing entries with the other
        /// Attribute lookups.
        /// </summary>
        public IReadOnlyList<FullAttributeRecord> LookupAttributesByAttr1(int groupId, string attr1)
        {
            var result = DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute
                , string.Join("\0||\0", "LookupAttributesByAttr1", groupId.ToString(), attr1, EffectiveOrCurrentDate.Date.Ticks.ToString()),
                () =>
                {
                    lock (m_oLocker)
                    {
                        DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupAttributesByAttr1");
                        List<FullAttributeRecord> retVal = DataAccessStatic.LookupAttributesByAttr1(pplusConn, groupId, attr1, EffectiveOrCurrentDate, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
                        DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                        return retVal;
                    }
                });
            return result;
        }

        /// <summary>
        /// Returns a new HashSet of the client grouping IDs for oClientInfo, so duplicate IDs
        /// collapse and each caller gets its own set. There is no RunCachedLookup or lock at this
        /// level; the cache objects are passed down to the helper.
        /// </summary>
        public HashSet<int> GetClientGroupingIds()
        {
            return new HashSet<int>(DataAccessStatic.GetClientGroupingIds(pplusConn, m_ProviderType, oClientInfo, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings));
        }

        /// <summary>
        /// Returns a price for two attribute values through the Pricing cache type. The factory
        /// queries pplusConn under m_oLocker.
        /// </summary>
        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook, string bizSegment)
        {
            // string.Join writes a null element as an empty string, so a null bizSegment and an
            // empty one share a cache entry. The effective day in the key keeps prices for
            // different dates apart.
            float retVal = DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Pricing
                , string.Join("\0||\0", PriceCode, PriceGroup, Attr1, Attr2, priceBook, bizSegment, EffectiveOrCurrentDate.Date.Ticks.ToString()),
                () =>
                {
                    lock (m_oLocker)
                    {
                        DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingAttr");
                        float retVal2 = DataAccessStatic.LookupPricingAttr(pplusConn, false, m_ProviderType, m_eCurrentSchemaVersion, PriceCode, PriceGroup, Attr1, Attr2, priceBook, bizSegment, EffectiveOrCurrentDate, m_oCache, m_oCacheSettings);
                        DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                        return retVal2;
                    }
                });
            return retVal;
        }

        /// <summary>
        /// Passes an empty business segment, which caches under the same key as a null one.
        /// </summary>
        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook)
        {
            return LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, priceBook, string.Empty);
        }

        /// <summary>
        /// Passes price book 0 and, through the overload above, an empty business segment.
        /// </summary>
        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2)
        {
            return LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, 0);
        }
    }
}
