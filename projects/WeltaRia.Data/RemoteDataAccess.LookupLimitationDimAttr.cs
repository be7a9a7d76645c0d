/*
 * Looks up dimensional prices, dimensional attribute values, limitation messages, interpolated
 * prices and attribute values, using SQL Server queries, stored procedures and, for attributes,
 * RaptorDB tables when they are loaded. The public LookupPricingDim overloads fill in defaults and
 * end in the string overload; it locks m_sLocker, opens one connection and tries each round type
 * from DataAccessStatic.DetermineRoundingOrderOfPrecedence through LookupPricingDimSingle until a
 * row matches, and returns 999999 when none does. LookupDimAttrSingle runs a similar query against
 * DimAttrPricing and stores non-limitation results in two dictionaries that share one composite
 * key. Every dimensional query adds filters and sort terms by schema version: product groups and
 * business segment, price book, and effective date. Attribute lookups go through
 * DataAccessStatic.RunCachedLookup, which is given a delegate that does the real work.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using WeltaRia.Data.Cache;
using System.Globalization;
using TormeVex.Brands;
using System.Text.RegularExpressions;

namespace WeltaRia.Data
{
    /// <summary>
    /// RemoteDataAccess is DataAccess that talks to the p_plus database.  Its meant to serve as a drop
    /// in replacement for DataAccess so as to enable remote sql databases.
    /// </summary>
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Lookup the message associated with giving back a certain limitation
        /// </summary>
        /// <param name="TableName"></param>
        /// <param name="GroupID"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, PricingReturnCodes ReturnCode, RoundFirst roundFirst, bool IsMessageNeedToTranslate)
        {
            //validate input
            if ((float.IsNaN(Width)) || (float.IsNaN(Height)) ||
                (float.IsInfinity(Width)) || (float.IsInfinity(Height)))
                return string.Empty;

            // Filled by ref from LookupDimAttr; a message is returned only when it comes back
            // true, otherwise the method returns the empty ReturnCodeString.
            bool islimit = false;
            string ReturnCodeString = string.Empty;
            string returnMessage = string.Empty;
            // Receives the message with every bracketed segment, brackets included, left out.
            StringBuilder sb = new StringBuilder();

            // LookupDimAttr takes the return code by ref, so the value parameter is copied into a
            // local to pass it.
            PricingReturnCodes returnCode = ReturnCode;
            // Width and Height are formatted with the invariant culture, so the text always uses
            // '.' as the decimal separator whatever the thread culture is.
            returnMessage = this.LookupDimAttr(TableName, GroupID, Width.ToString(System.Globalization.CultureInfo.InvariantCulture),
                Height.ToString(System.Globalization.CultureInfo.InvariantCulture), ref returnCode, roundFirst, "0", true, ref islimit);

            // Remove square brackets from message string.
            if (returnMessage.Length > 0)
            {
                // Copies every character outside square brackets. For example "Width [96]96[96]
                // max" becomes "Width 96 max". Nesting is not tracked: any ']' ends the skipped
                // segment.
                char[] dataChars = returnMessage.ToCharArray();
                bool shouldIgnore = false;
                foreach (char c in dataChars)
                {
                    // A '[' starts skipping and a ']' ends it; neither bracket is ever copied.
                    if (c == '[')
                        shouldIgnore = true;
                    else if (c == ']')
                        shouldIgnore = false;
                    else
                        if (!shouldIgnore) sb.Append(c);
                }
                // Only rows flagged as limitations produce text. A non-limitation result falls
                // through to the empty string at the end.
                if (islimit == true)
                {
                    // Make sure string is not empty before translating.
                    if (!string.IsNullOrEmpty(sb.ToString()) && IsMessageNeedToTranslate)
                    {
                        // If message is from "p_PlusValidators", use Param value in range messages.
                        if ((returnMessage.IndexOf("No valid") > -1))
                        {
                            // When the raw message contains "No valid", the unstripped message is
                            // translated under the negated group ID, so GroupID "12" becomes
                            // "-12". Int32.Parse throws FormatException when GroupID is not an
                            // integer.
                            return DataAccessStatic.Translate(returnMessage, TranslationTables.ParadigmBase,
                                (0 - Int32.Parse(GroupID)).ToString(),
                              "AttrValue", m_bEnableTranslator, m_oTranslator);
                        }
                        
                        // The stripped text is translated under the plain group ID. If the
                        // translation comes back unchanged, the stripped text is returned below.
                        string translatedValue = DataAccessStatic.Translate(sb.ToString(), TranslationTables.ParadigmBase, GroupID,
                            "AttrValue", m_bEnableTranslator, m_oTranslator);
                        // Only a changed translation can still hold bracketed markers, and those
                        // are swapped for the numbers that follow them in the raw message.
                        if (translatedValue != sb.ToString())
                        {
                            
                            // Parse values out of square brackets
                            MatchCollection matches;
                            // Lookbehind and lookahead capture the text inside each bracket pair
                            // without the brackets, so "Width [96]96.5[96] max" gives two matches,
                            // both "96".
                            matches = Regex.Matches(returnMessage, @"(?<=\[)[^]]*(?=\])");
                            // The opening and closing markers around a value yield two equal
                            // matches in a row; remembering the last one skips the second.
                            string lastMatch = string.Empty;
                            foreach (Match match in matches)
                            {
                                if (lastMatch != match.Value)
                                {
                                    lastMatch = match.Value;
                                    // Rebuilds the marker with its brackets so it can be found in
                                    // the raw message and replaced in the translation.
                                    string originalValueString = string.Concat("[", match.Value, "]");
                                    // Position just after the first occurrence of the marker. In
                                    // "Width [96]96.5[96] max", "[96]" starts at 6, so index is
                                    // 10.
                                    int index = returnMessage.IndexOf(originalValueString, 0) + originalValueString.Length;
                                    // Despite its name, this is the position of the closing
                                    // marker, searched from index, which is 14 in the example. If
                                    // there is no second marker, IndexOf gives -1 and Substring
                                    // throws.
                                    int length = returnMessage.IndexOf(originalValueString, index);
                                    // Substring(10, 4) gives "96.5", which is parsed with the
                                    // invariant culture to match how the database text is written.
                                    float originalValue = float.Parse(returnMessage.Substring(index, length - index),                                         
                                         System.Globalization.CultureInfo.InvariantCulture);
                                    // float.ToString() uses the current culture, so the number
                                    // appears in the user's format. Every occurrence of the marker
                                    // in the translation is replaced.
                                    translatedValue = translatedValue.Replace(originalValueString, originalValue.ToString());
                                }
                            }
                            return translatedValue;
                        }
                    } 
                    // Either translation is off, the stripped text is empty, or this branch was
                    // skipped; the stripped text is returned without translation.
                    return sb.ToString();
                }
            }
            // Always empty at this point: reached when the lookup gave no message or the row was
            // not a limitation.
            return ReturnCodeString;
        }

        /// <summary>
        /// Effectively the same as DataAccess, except no binary charm.  Grabs
        /// value from database.  T is intended to be either string or float.  
        /// If it is not a float, assumes T is a string.
        /// </summary>
        /// <param name="pplusConn"></param>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="RoundType"></param>
        /// <param name="bizSegment"></param>
        /// <param name="ByHeight"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        private float? LookupPricingDimSingle<T>(
            SqlConnection pplusConn, string PriceCode, string PriceGroup,
            T Width, T Height, PricingReturnCodes RoundType, int priceBook,
            string bizSegment, bool ByHeight,
            ref PricingReturnCodes ReturnCode)
        {
            // Finds the first dimpricing row whose width and height compare to the request with
            // the operators chosen for RoundType. On a hit it returns the price and sets
            // ReturnCode; on a miss it returns null and leaves ReturnCode alone.
            using (SqlCommand cmd = new SqlCommand())
            {
                // TOP 1 keeps only the first row of the ordering built below. NOLOCK reads without
                // taking shared locks.
                string SQL = "SELECT TOP 1 price FROM dimpricing WITH (NOLOCK) ";

                // The product-group join is added only from the BizSegment schema onward, because
                // only that branch refers to pg.StartQuoteDate.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.BizSegment)
                {
                    SQL += "LEFT OUTER JOIN productgroups pg WITH (NOLOCK) ON pg.id = ProdGroupID ";
                }

                SQL += "WHERE pricecode = @PriceCode AND groupid = @GroupID ";

                string roundWidthQuery;
                string roundHeightQuery;
                // The round type picks the comparison operator for each dimension. Operators are
                // joined into the SQL text, while the values stay parameters.
                DataAccessStatic.GetRoundTypeOperators(RoundType, out roundWidthQuery, out roundHeightQuery);

                // Produces, for example, "AND width <op> @Width AND height <op> @Height", with
                // each operator taken from the pair above.
                SQL += "AND width " + roundWidthQuery + " @Width AND height " + roundHeightQuery + " @Height ";

                // The code parameter becomes NVarChar from the DimensionalString schema onward and
                // VarChar before it.
                cmd.Parameters.Add("@PriceCode", m_eCurrentSchemaVersion >= DBSchemaVersions.DimensionalString ? SqlDbType.NVarChar : SqlDbType.VarChar);
                cmd.Parameters.Add("@GroupID", SqlDbType.Int);
                cmd.Parameters.Add("@Width", SqlDbType.Float);
                cmd.Parameters.Add("@Height", SqlDbType.Float);

                if (m_eCurrentSchemaVersion >= DBSchemaVersions.PriceBooking)
                {
                    // Rows with a null or zero PriceBook apply to every book. Rows for the
                    // requested book qualify too, so priceBook 0 matches only the general rows.
                    SQL += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = @PriceBook) ";
                    cmd.Parameters.AddWithValue("@PriceBook", priceBook);
                }

                string order = string.Empty;
                // A Limitation lookup gets no dimension sort; every other round type sorts by both
                // dimensions, height first when ByHeight is set.
                if (RoundType != PricingReturnCodes.Limitation)
                {
                    order = ByHeight ? "Height,Width" : "Width,Height";
                }
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.BizSegment)
                {
                    // Rows with an empty or null BizSegment match every segment, and a null
                    // argument is sent as an empty string.
                    SQL += " and (BizSegment = @BizSegment or BizSegment = '' or BizSegment is null)";
                    cmd.Parameters.AddWithValue("@BizSegment", bizSegment ?? string.Empty);
                    // A row qualifies when it is already in effect on the effective date and its
                    // product group's quote window, where present, includes that date.
                    SQL += " and " +
                           "(EffectiveDate <= @EffectiveDate or EffectiveDate is null) " +
                           "and (pg.StartQuoteDate <= @EffectiveDate or pg.StartQuoteDate is null) " +
                           "and (pg.StopQuoteDate >= @EffectiveDate or pg.StopQuoteDate is null) ";
                    // Need to sort by the quote start date, so if there is more than 1 active for the same price then it will choose the latest one
                    if (!string.IsNullOrEmpty(order))
                        order += ",";
                    // For example, "Width,Height,pg.StartQuoteDate DESC, EffectiveDate DESC". For
                    // a Limitation lookup the comma is skipped and the order starts with the date.
                    order += "pg.StartQuoteDate DESC, EffectiveDate DESC";
                    // EffectiveOrCurrentDate is shared by every date comparison in this query.
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }
                else if (m_eCurrentSchemaVersion >= DBSchemaVersions.EffectiveDate)
                {
                    SQL += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) ";
                    if (!string.IsNullOrEmpty(order))
                        order += ",";
                    order += "EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }

                // A Limitation lookup on a schema older than EffectiveDate has no ORDER BY, so TOP
                // 1 returns whichever matching row the server yields first.
                if (!string.IsNullOrEmpty(order))
                    SQL += " ORDER BY " + order;

                cmd.Connection = pplusConn;
                cmd.CommandText = SQL;
                cmd.CommandType = CommandType.Text;
                // A blank or whitespace-only code is sent as DBNull; any other code is bound as
                // it is.
                if (PriceCode.Trim().Length == 0) cmd.Parameters["@PriceCode"].Value = DBNull.Value;
                else cmd.Parameters["@PriceCode"].Value = PriceCode;
                // The group string is bound to an Int parameter, so it is converted only when the
                // command runs, and a non-numeric group fails there.
                cmd.Parameters["@GroupID"].Value = PriceGroup;
                // Width and Height of type T go into Float parameters. The string overloads pass
                // text, which is converted when the command runs.
                cmd.Parameters["@Width"].Value = Width;
                cmd.Parameters["@Height"].Value = Height;

                float? lookup = null;
                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    if (rdr.Read())
                    {
                        // The price is read as double and narrowed to float. GetDouble throws if
                        // the column holds NULL.
                        lookup = (float)rdr.GetDouble(0);
                        // Reports which round type found the row, so callers learn how the match
                        // was made.
                        ReturnCode = RoundType;
                    }
                }
                return lookup;
            }
        }

        /// <summary>
        /// Lookup dimensional pricing by best fit match, also taking priceBook as an argument (for SQL tablesv8).
        /// </summary>
        /// <param name="pplusConn"></param>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="TotalDimensions"></param>
        /// <param name="priceBook"></param>
        /// <param name="bizSegment"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        private float? LookupPricingDimBestFitMatch<T, U>(SqlConnection pplusConn, string PriceCode, string PriceGroup,
            T Width, T Height, U TotalDimensions, int priceBook, string bizSegment,
            ref PricingReturnCodes ReturnCode)
        {
            //this method assumes that the datatype of Width and Height is the same

            using (SqlCommand cmd = new SqlCommand())
            {
                // Finds the cheapest-fitting cell that covers the request: width, height and their
                // total must all be at least the requested values, and the smallest
                // TotalWidthAndHeight wins.
                string SQL = "select top 1 price ";
                SQL += "from dimpricing  with (NOLOCK)  ";
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.BizSegment)
                {
                    SQL += "left outer join productgroups pg with (NOLOCK) on pg.id = ProdGroupID ";
                }
                SQL += "where pricecode = @PriceCode and groupid = @GroupID ";
                // Unlike the single lookup, no rounding operators are used; both dimensions must
                // be at least the request.
                SQL += "and width >= @Width and height >= @Height ";
                SQL += "and TotalWidthAndHeight >= @TotalWidthAndHeight ";

                cmd.Parameters.Add("@PriceCode", m_eCurrentSchemaVersion >= DBSchemaVersions.DimensionalString ? SqlDbType.NVarChar : SqlDbType.VarChar);
                cmd.Parameters.Add("@GroupID", SqlDbType.Int);
                cmd.Parameters.Add("@Width", SqlDbType.Float);
                cmd.Parameters.Add("@Height", SqlDbType.Float);
                cmd.Parameters.Add("@TotalWidthAndHeight", SqlDbType.Float);

                if (m_eCurrentSchemaVersion >= DBSchemaVersions.PriceBooking)
                {
                    // Same price-book rule as the single lookup: a null or zero PriceBook applies
                    // to every book.
                    SQL += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = @PriceBook) ";
                    cmd.Parameters.AddWithValue("@PriceBook", priceBook);
                }
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.BizSegment)
                {
                    SQL += " and (BizSegment = @BizSegment or BizSegment = '' or BizSegment is null)";
                    cmd.Parameters.AddWithValue("@BizSegment", bizSegment ?? string.Empty);
                    SQL += " and " +
                           "(EffectiveDate <= @EffectiveDate or EffectiveDate is null) " +
                           "and (pg.StartQuoteDate <= @EffectiveDate or pg.StartQuoteDate is null) " +
                           "and (pg.StopQuoteDate >= @EffectiveDate or pg.StopQuoteDate is null) ";
                    // Ties on total size go to the newest product-group quote start and then to
                    // the newest effective date.
                    SQL += " order by " +
                           "TotalWidthAndHeight ASC, " +
                           "pg.StartQuoteDate DESC, " + // Need to sort by the quote start date, so if there is more than 1 active for the same price then it will choose the latest one
                           "EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }
                else if (m_eCurrentSchemaVersion >= DBSchemaVersions.EffectiveDate)
                {
                    SQL += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) ";
                    SQL += " order by " +
                           "TotalWidthAndHeight ASC, " + 
                           "EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }
                else
                {
                    // Without date columns, the only sort is total size ascending.
                    SQL += "order by TotalWidthAndHeight ASC";
                }

                cmd.CommandText = SQL;
                cmd.Connection = pplusConn;
                cmd.CommandType = CommandType.Text;

                if (PriceCode.Trim().Length == 0) cmd.Parameters["@PriceCode"].Value = DBNull.Value;
                else cmd.Parameters["@PriceCode"].Value = PriceCode;
                cmd.Parameters["@GroupID"].Value = PriceGroup;
                cmd.Parameters["@Width"].Value = Width;
                cmd.Parameters["@Height"].Value = Height;
                // TotalDimensions of type U is bound to a Float parameter, like Width and Height.
                cmd.Parameters["@TotalWidthAndHeight"].Value = TotalDimensions;

                float? lookup = null;
                using (var rdr = cmd.ExecuteReader())
                {
                    if (rdr.Read())
                    {
                        lookup = (float)rdr.GetDouble(0);
                        // A hit always reports BestFitMatch, whatever rounding the caller asked
                        // for.
                        ReturnCode = PricingReturnCodes.BestFitMatch;
                    }
                }

                return lookup;
            }
        }


        /// <summary>
        /// Lookup dimensional pricing.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
            ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
        {
	        // The whole lookup is serialized on m_sLocker, the same lock used by
	        // LookupPricingNonDim and the RaptorDB attribute path.
	        lock (m_sLocker)
	        {
                float? lookup = null;
                // Stays NotFound unless some round type returns a row; LookupPricingDimSingle
                // changes it only on a hit.
                ReturnCode = PricingReturnCodes.NotFound;

                PricingReturnCodes[] returnCodes;
                bool roundHeightFirstWithFloat;
                // Gives the round types to try, in order, and whether the sort should put height
                // first.
                DataAccessStatic.DetermineRoundingOrderOfPrecedence(roundFirst, out returnCodes, 
                    out roundHeightFirstWithFloat);

                // One connection serves every attempt and is disposed when the loop ends.
                using (SqlConnection pplusConn = GetSQLConnection())
                {
                    // The first round type that returns a price wins; later ones are never
                    // queried.
                    foreach (PricingReturnCodes returnCode in returnCodes)
                    {
                        // T is inferred as string here, so the dimensions reach SQL as text.
                        lookup = LookupPricingDimSingle(pplusConn, PriceCode,
                                                        PriceGroup, Width, Height,
                                                        returnCode, priceBook, bizSegment, roundHeightFirstWithFloat, ref ReturnCode);
                        if (lookup != null) break;
                    }
                }

                // 999999 marks no match; ReturnCode is then still NotFound.
                return lookup != null ? lookup.Value : 999999;
	        }
        }

        /// <summary>
        /// Overload that accepts strings.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
            ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook)
        {
            // Defaults the business segment to empty, which matches only rows with an empty or
            // null BizSegment.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, priceBook, string.Empty);
        }
        /// <summary>
        /// Overload that accepts strings.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
            ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            // Price book 0 matches only rows whose PriceBook is null or 0.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, 0);
        }
        /// <summary>
        /// Overload that accepts strings.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
            ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            // Defaults to RoundFirst.Width.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook, bizSegment);
        }
        /// <summary>
        /// Overload that accepts strings.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            // Width rounding first, with an empty business segment through the next overload.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook);
        }
        /// <summary>
        /// Overload that accepts strings.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            // Width rounding first, price book 0 and an empty business segment.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, 0);
        }
        #region Float Overloads

        /// <summary>
        /// Overload that accepts floats.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
            ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
        {


	        //validate input
	        if ((float.IsNaN(Width)) || (float.IsNaN(Height)) ||
	            (float.IsInfinity(Width)) || (float.IsInfinity(Height)))
	        {
	            // NaN or infinite dimensions return the not-found sentinel at once, without taking
	            // the lock or opening a connection.
	            ReturnCode = PricingReturnCodes.NotFound;
	            return 999999;
	        }
            // The "R" round-trip format keeps enough digits to read back the same float.
            return LookupPricingDim(PriceCode, PriceGroup,
                Width.ToString("R"), Height.ToString("R"),
                ref ReturnCode, roundFirst, priceBook, bizSegment);
        }
        /// <summary>
        /// Overload that accepts floats.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
            ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook)
        {
            // Empty business segment through the full float overload, which also checks for NaN
            // and infinity.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, priceBook, string.Empty);
        }
        /// <summary>
        /// Overload that accepts floats.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            // Price book 0, which matches only general rows.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, 0);
        }
        /// <summary>
        /// Overload that accepts floats.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            // Width rounding first.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook, bizSegment);
        }
        /// <summary>
        /// Overload that accepts floats.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            // Width rounding first and an empty business segment.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook);
        }
        /// <summary>
        /// Overload that accepts floats.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            // Width rounding first, price book 0 and an empty business segment.
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, 0);
        }

        #endregion

        #region New Attribute Lookup Code

        /// <summary>
        /// Effectively the same as DataAccess, except no binary charm.  Grabs
        /// value from database.  T is intended to be either string or float.
        /// If it is not a float, assumes T is a string.
        /// </summary>
        /// <param name="pplusConn"></param>
        /// <param name="Code"></param>
        /// <param name="Group"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="RoundType"></param>
        /// <param name="bizSegment"></param>
        /// <param name="ByHeight"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        private string LookupDimAttrSingle<T>(
            SqlConnection pplusConn, string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, 
            string bizSegment, bool ByHeight, ref PricingReturnCodes ReturnCode, bool CheckForLimitation,
            ref bool IsLimitation)
        {
            // Serves callers that do not need the row ID. The ID stays Guid.Empty on a miss, and
            // that value is what gets cached.
            Guid dlmRowID = Guid.Empty;
            return LookupDimAttrSingle<T>(pplusConn, Code, Group, Width, Height, RoundType, bizSegment, ByHeight, 
                ref ReturnCode, CheckForLimitation, ref IsLimitation, ref dlmRowID);
        }

        /// <summary>
        /// Effectively the same as DataAccess, except no binary charm.  Grabs
        /// value from database.  T is intended to be either string or float.
        /// If it is not a float, assumes T is a string.
        /// </summary>
        /// <param name="pplusConn"></param>
        /// <param name="Code"></param>
        /// <param name="Group"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="RoundType"></param>
        /// <param name="bizSegment"></param>
        /// <param name="ByHeight"></param>
        /// <param name="ReturnCode"></param>
        /// <returns></returns>
        private string LookupDimAttrSingle<T>(
            SqlConnection pplusConn, string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, 
            string bizSegment, bool ByHeight, ref PricingReturnCodes ReturnCode, bool CheckForLimitation,
            ref bool IsLimitation, ref System.Guid ID)
        {
            // Null means no row. A null is cached too, so a repeated miss does not query again.
            string ret = null;
            // The key covers every input that shapes the query except CheckForLimitation, for
            // example "A | 7 | 36 | 48 | Limitation |  | False". Float ToString here uses the
            // current culture.
            string key = Code + " | " + Group + " | " + Width.ToString() + " | " + Height.ToString() + 
                " | " + RoundType.ToString() + " | " + bizSegment + " | " + ByHeight.ToString();

            // Limitation checks always go to the database and are never cached, because cached
            // entries lack fldDesc and could not set IsLimitation.
            if (!CheckForLimitation && m_oDimAttrSingleCache.ContainsKey(key))
            {
                ret = m_oDimAttrSingleCache[key];
                // The ID cache is checked on its own, though both caches are written together
                // below.
                if (m_oDimAttrSingleIDCache.ContainsKey(key))
                {
                    ID = m_oDimAttrSingleIDCache[key];
                }
                // A cached null leaves ReturnCode untouched, just like a database miss.
                if (ret != null)
                    ReturnCode = RoundType;
            }
            else
            {
                using (SqlCommand cmd = new SqlCommand())
                {

                string SQL;
                if (CheckForLimitation)
                {
                    // fldDesc is selected only when the limitation flag is needed.
                    SQL = "SELECT TOP 1 AttrValue, fldDesc, DimAttrPricing.ID FROM DimAttrPricing WITH (NOLOCK) ";               
                }
                else
                {
                    SQL = "SELECT TOP 1 AttrValue, DimAttrPricing.ID FROM DimAttrPricing WITH (NOLOCK) ";
                }
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.BizSegment)
                {
                    SQL += "LEFT OUTER JOIN productgroups pg WITH (NOLOCK) ON pg.id = ProdGroupID ";
                }

                SQL += "WHERE code = @Code AND groupid = @GroupID ";

                // Code is bound with its value directly; the group is bound by AddWithValue as a
                // string.
                cmd.Parameters.Add("@Code", m_eCurrentSchemaVersion >= DBSchemaVersions.DimensionalString ? SqlDbType.NVarChar : SqlDbType.VarChar).Value = Code;
                cmd.Parameters.AddWithValue("@GroupID", Group);

                string roundWidthQuery;
                string roundHeightQuery;
                DataAccessStatic.GetRoundTypeOperators(RoundType, out roundWidthQuery, out roundHeightQuery);

                // Floats are formatted with the invariant culture. Any other T uses its own
                // ToString, so a string width must already use '.' or double.Parse throws
                // FormatException.
                bool bIsFloat = Width is float;
                string widthAsString = bIsFloat ? Convert.ToSingle(Width).ToString(System.Globalization.CultureInfo.InvariantCulture) : Width.ToString();
                string heightAsString = bIsFloat ? Convert.ToSingle(Height).ToString(System.Globalization.CultureInfo.InvariantCulture) : Height.ToString();

                SQL += "AND width " + roundWidthQuery + " @Width AND height " + roundHeightQuery + " @Height ";
                // Dimensions are always sent as doubles, whatever T is.
                cmd.Parameters.Add("@Width", SqlDbType.Float).Value = double.Parse(widthAsString, System.Globalization.CultureInfo.InvariantCulture);
                cmd.Parameters.Add("@Height", SqlDbType.Float).Value = double.Parse(heightAsString, System.Globalization.CultureInfo.InvariantCulture);

                // Unlike the pricing lookup, the dimension sort applies to every round type,
                // including Limitation, so the ORDER BY is never empty.
                string order = ByHeight ? "Height,Width" : "Width,Height";
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.BizSegment)
                {
                    SQL += " and (BizSegment = @BizSegment or BizSegment = '' or BizSegment is null)";
                    cmd.Parameters.AddWithValue("@BizSegment", bizSegment ?? string.Empty);
                    SQL += " and " +
                           "(EffectiveDate <= @EffectiveDate or EffectiveDate is null) " +
                           "and (pg.StartQuoteDate <= @EffectiveDate or pg.StartQuoteDate is null) " +
                           "and (pg.StopQuoteDate >= @EffectiveDate or pg.StopQuoteDate is null) ";
                    // Same tiebreak as pricing: newest product-group quote start, then newest
                    // effective date.
                    order += ",pg.StartQuoteDate DESC,EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }
                else if (m_eCurrentSchemaVersion >= DBSchemaVersions.EffectiveDate)
                {
                    SQL += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) ";
                    order += ",EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }

                // There is no leading space, which works because every branch above ends in a
                // space or a closing parenthesis.
                SQL += "ORDER BY " + order;

                cmd.CommandText = SQL;
                cmd.Connection = pplusConn;
                cmd.CommandType = CommandType.Text;

                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    if (rdr.Read())
                    {
                        ReturnCode = RoundType;
                        // AttrValue is read as a string; GetString throws if it is NULL.
                        ret = rdr.GetString(0);
                        if (CheckForLimitation)
                        {
                            // IsLimitation is written only for limitation checks that find a row;
                            // otherwise the caller's value is kept.
                            IsLimitation = (rdr["fldDesc"].ToString() == "Limitation");
                        }
                        // The ID column is cast straight to Guid.
                        ID = (System.Guid)rdr["ID"];
                    }
                }
                }

                // Reached only after a cache miss when CheckForLimitation is false, so the key is
                // not yet present and Add will not find a duplicate. On a miss, the ID stored is
                // whatever value the caller passed in.
                if (!CheckForLimitation)
                {
                    m_oDimAttrSingleCache.Add(key, ret);
                    m_oDimAttrSingleIDCache.Add(key, ID);
                }
            }

            return ret;
        }

        #region New ZALDETIAAttr based lookup

        /// <summary>
        /// Lookup non dimensional pricing
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="priceBook"></param>
        /// <returns></returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook, string bizSegment)
        {
            // Holds the shared lock while DataAccessStatic runs the query on a fresh connection,
            // which is disposed afterward.
            lock (m_sLocker)
            {
                using (SqlConnection pplusConn = GetSQLConnection())
                {
                    return DataAccessStatic.LookupPricingNonDim(pplusConn, true, null, m_eCurrentSchemaVersion, PriceCode, PriceGroup, priceBook, bizSegment,
                        EffectiveOrCurrentDate);
                }
            }
        }

        /// <summary>
        /// Overlaod that accepts priceBook.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="priceBook"></param>
        /// <returns></returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook)
        {
            // Empty business segment.
            return LookupPricingNonDim(PriceCode, PriceGroup, priceBook, string.Empty);
        }

        /// <summary>
        /// Overload that doesn't take in a defaultBook.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <returns></returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup)
        {
            // Price book 0, so only rows with a null or zero PriceBook qualify.
            return LookupPricingNonDim(PriceCode, PriceGroup, 0);
        }

        #endregion
        #endregion

        #region Interpolation Lookup Stuff

        /// <summary>
        /// Empty business segment through the full overload.
        /// </summary>
        public float LookupPricingDimInterpolation(string PriceCode, Int32 PriceGroup, float Width, float Height, int priceBook, EdgeInterpolation edgeInterpolation)
        {
            return LookupPricingDimInterpolation(PriceCode, PriceGroup, Width, Height, priceBook, string.Empty, edgeInterpolation);
        }
        /// <summary>
        /// Lookup dimensional data using interpolation.
        /// </summary>
        /// <param name="PriceCode"></param>
        /// <param name="PriceGroup"></param>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <param name="priceBook"></param>
        /// <param name="bizSegment"></param>
        /// <param name="edgeInterpolation"></param>
        /// <returns></returns>
        public float LookupPricingDimInterpolation(string PriceCode, Int32 PriceGroup, float Width, float Height, int priceBook, string bizSegment,
            EdgeInterpolation edgeInterpolation)
        {
            //validate input
            if ((float.IsNaN(Width)) || (float.IsNaN(Height)) ||
                (float.IsInfinity(Width)) || (float.IsInfinity(Height)))
                return 999999;

            // 999999 is both the starting value and the not-found result.
            float retval = 999999;
            
            // bNoInner is set when the first procedure returns no row, and bNoOuter when the
            // fourth returns none.
            bool bNoOuter = false;
            bool bNoInner = false;

            // The four corner prices, one from each procedure; 999999 stays for any corner that
            // returned nothing.
            float maxperimXP = 999999;
            float maxpricexY = 999999;
            
            float maxperimXY = 999999;
            float maxpricexP = 999999;

            // The bounds start at the extremes so the Math.Max and Math.Min calls below take the
            // first real values. A bound still at MaxValue means that side was never found.
            float minwidth = float.MinValue;
            float minheight = float.MinValue;
            float maxwidth = float.MaxValue;
            float maxheight = float.MaxValue;

            using (SqlConnection pplusConn = GetSQLConnection())
            {
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = pplusConn;
                    // All four procedures run on one command with the same parameters; only
                    // CommandText changes between them.
                    cmd.CommandText = "DimPriceInterpolateMaxWMaxH";
                    cmd.CommandType = CommandType.StoredProcedure;

                    // A blank or whitespace price code is sent as DBNull, as in the ad hoc
                    // queries.
                    cmd.Parameters.AddWithValue("@PriceCode", PriceCode.Trim().Length == 0 ? (object)DBNull.Value : PriceCode);
                    cmd.Parameters.AddWithValue("@PriceGroup", PriceGroup);
                    cmd.Parameters.AddWithValue("@Width", Width);
                    cmd.Parameters.AddWithValue("@Height", Height);
                    cmd.Parameters.AddWithValue("@PriceBook", priceBook);
                    cmd.Parameters.AddWithValue("@BizSegment", bizSegment ?? string.Empty);
                    cmd.Parameters.AddWithValue("@CurrentDate", EffectiveOrCurrentDate);

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            // The first procedure's row gives the base price and the lower width
                            // and height bounds.
                            maxpricexP = Convert.ToSingle(rdr["Price"]);
                            minwidth = Convert.ToSingle(rdr["Width"]);
                            minheight = Convert.ToSingle(rdr["Height"]);
                        }
                        else
                        {
                            bNoInner = true;
                        }
                    }
                    //get the data from the SPROC which sorts by extreme then gets the top
                    cmd.CommandText = "DimPriceInterpolateMaxWMinH";
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            // The second procedure can raise the lower width bound and lower the
                            // upper height bound.
                            maxpricexY = Convert.ToSingle(rdr["Price"]);

                            minwidth = Math.Max(Convert.ToSingle(rdr["Width"]), minwidth);
                            maxheight = Math.Min(Convert.ToSingle(rdr["Height"]), maxheight);
                        }
                    }

                    //get the data from the SPROC which sorts by extreme then gets the top
                    cmd.CommandText = "DimPriceInterpolateMinWMaxH";
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            // The third procedure can lower the upper width bound and raise the
                            // lower height bound.
                            maxperimXP = Convert.ToSingle(rdr["Price"]);
                            maxwidth = Math.Min(Convert.ToSingle(rdr["Width"]), maxwidth);
                            minheight = Math.Max(Convert.ToSingle(rdr["Height"]), minheight);
                        }
                    }

                    //get the data from the SPROC which sorts by extreme then gets the top
                    cmd.CommandText = "DimPriceInterpolateMinWMinH";
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            // The fourth procedure gives the opposite corner and can lower both
                            // upper bounds.
                            maxperimXY = Convert.ToSingle(rdr["Price"]);
                            maxwidth = Math.Min(Convert.ToSingle(rdr["Width"]), maxwidth);
                            maxheight = Math.Min(Convert.ToSingle(rdr["Height"]), maxheight);
                        }
                        else
                        {
                            bNoOuter = true;
                        }
                    }
                }

                // The edge mode decides what happens when the request lies outside the table.
                switch (edgeInterpolation)
                {
                    case EdgeInterpolation.Extrapolate:
                        //make sure that no null values are returned
                        if (bNoInner)
                        {
                            // Without the base corner there is nothing to extend from.
                            return retval;  //999999
                        }
                        else if (bNoOuter)
                        {
                            // Neither the third nor the fourth procedure set a width bound, so the
                            // width axis is pinned to (0, 0). Prices then grow in proportion:
                            // minwidth 40, maxpricexY 100 and Width 50 give 125.
                            if (maxwidth == float.MaxValue)
                            {
                                //widthcheck
                                maxwidth = 0;
                                maxperimXY = 0;
                                maxperimXP = 0;
                            }
                            // The same zero pinning applies on the height axis when no upper
                            // height was found.
                            if (maxheight == float.MaxValue)
                            {
                                //heightcheck
                                maxheight = 0;
                                maxperimXY = 0;
                                maxpricexY = 0;
                            }
                        }
                        break;
                    // Any missing corner makes the lookup fail.
                    case EdgeInterpolation.KillAll:
                        if (bNoInner || bNoOuter)
                        {
                            return retval;  //999999
                        }
                        break;

                    // BestFit collapses a missing side onto the known side, which makes the min
                    // and max equal so one of the single-axis branches below is chosen.
                    case EdgeInterpolation.BestFit:
                        if (bNoInner)
                        {
                            return retval;  //999999
                        }
                        else if (bNoOuter)
                        {
                            if (maxwidth == float.MaxValue)
                            {
                                //widthcheck
                                maxwidth = minwidth;
                                // Copying the known prices makes the collapsed width axis flat, so
                                // the price does not change along it.
                                maxperimXY = maxpricexY;
                                maxperimXP = maxpricexP;
                            }
                            if (maxheight == float.MaxValue)
                            {
                                //heightcheck
                                maxheight = minheight;
                                // Same for height, so the result falls back to the nearest known
                                // row.
                                maxperimXY = maxperimXP;
                                maxpricexY = maxpricexP;
                            }
                        }
                        break;
                }

                // Both axes collapsed means an exact grid point, priced by the first procedure.
                if ((minwidth == maxwidth) && (minheight == maxheight))
                {
                    retval = maxpricexP;
                }
                else if (minwidth == maxwidth)
                {
                    // Width is fixed, so only height is interpolated, between the upper-height and
                    // lower-height prices.
                    retval = CalcInterpolatedPrice(Height, maxheight, minheight, maxperimXY, maxperimXP);
                }
                else if (minheight == maxheight)
                {
                    // Height is fixed, so only width is interpolated.
                    retval = CalcInterpolatedPrice(Width, maxwidth, minwidth, maxperimXY, maxpricexY);
                }
                else
                {
                    // Bilinear: interpolate width at the upper height and at the lower height,
                    // then interpolate between them by height. With corners (40,30)=100,
                    // (60,30)=140, (40,50)=120 and (60,50)=180, a request of 50x40 gives 150 and
                    // 120, then 135.
                    float someMaxHeightXPrice = CalcInterpolatedPrice(Width, maxwidth, minwidth, maxperimXY, maxpricexY);
                    float someMaxHeightYPrice = CalcInterpolatedPrice(Width, maxwidth, minwidth, maxperimXP, maxpricexP);
                    retval = CalcInterpolatedPrice(Height, maxheight, minheight, someMaxHeightXPrice, someMaxHeightYPrice);
                }
            }

            return retval;
        }

        /// <summary>
        /// Grab the CalcInterpolatedPrice from the ZALDETIA.Pricing Interpolation
        /// </summary>
        /// <param name="MyDim"></param>
        /// <param name="MinDim"></param>
        /// <param name="MaxDim"></param>
        /// <param name="MinPrice"></param>
        /// <param name="MaxPrice"></param>
        /// <returns></returns>
        float CalcInterpolatedPrice(float MyDim, float MinDim, float MaxDim, float MinPrice, float MaxPrice)
        {
            // The straight line through (MinDim, MinPrice) and (MaxDim, MaxPrice), evaluated at
            // MyDim; callers pass the upper bound first. For (50, 60, 40, 180, 120) the slope is
            // 3, giving 150. Equal dimensions would divide by zero, which the branches above
            // avoid.
            return ((MinPrice - MaxPrice) / (MinDim - MaxDim)) * (MyDim) + MinPrice - ((MinPrice - MaxPrice) / (MinDim - MaxDim)) * (MinDim);
        }
        #endregion

        /// <summary>
        /// Grab the price books out of the p_plus database.
        /// </summary>
        /// <returns></returns>
        public PKPriceBookList GetAllPriceBooks()
        {
            // The connection is disposed as soon as the static helper returns.
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetAllPriceBooks(conn, true, m_eCurrentSchemaVersion);
            }
        }

        #region New ZALDETIAAttr based lookup

        /// <summary>
        /// Retrieve a raptorDB based on some criteria...using FENMERO's ThreadLocking.
        /// </summary>
        private void InitRaptorDB(bool twoAttrKey)
        {
            // State fields are passed by ref so the static helper can record on this instance
            // which tables it looked up and loaded; m_sLocker is passed in for locking.
            DataAccessStatic.InitRaptorDB
                (twoAttrKey, m_sLocker, m_bUseRaptorDB, m_iPKVersion, m_oPKDLLList, m_iCurrentBrandID,
                 m_lBrands, m_sConfiguratorPath, ref m_eRaptorAttributeSchemaVersion,
                 ref m_bLookedUpRaptorTwoKeyDBInfo, ref m_oAttributeTableTwoAttrKey, 
                 ref m_bLookedUpRaptorThreeKeyDBInfo, ref m_oAttributeTableThreeAttrKey);            
        }

        /// <summary>
        /// Returns a list of attributes, given two attribute codes.
        /// If no results are found, it will return and empty dictionary.
        /// </summary>
        /// <param name="Attr1"></param>
        /// <param name="Attr2"></param>
        /// <param name="GroupID"></param>
        /// <returns></returns>
        public IDictionary<string, string> LookupAttributesByAttr1And2(string Attr1, string Attr2, int GroupID)
        {
            // The cache key joins the arguments with "\0||\0" and adds the effective day's ticks,
            // so entries differ per day. The two converters turn the dictionary into a tuple array
            // for storage and back.
            return DataAccessStatic.RunCachedLookup<IDictionary<string, string>, Tuple<string, string>[]>
                (
                    m_oCache,
                    m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.LookupAttributesByAttr1And2,
                    string.Join("\0||\0", new object[] { Attr1, Attr2, GroupID, EffectiveOrCurrentDate.Date.Ticks.ToString() }),
                    () =>
                        {
                            // RaptorDB is used only if enabled and its two-key table loaded;
                            // otherwise the SQL path below runs.
                            if (m_bUseRaptorDB)
                                InitRaptorDB(true);

                            if (m_bUseRaptorDB && m_oAttributeTableTwoAttrKey != null)
                                return RaptorDataAccessStatic.LookupAttributeByAttribute1And2(m_oAttributeTableTwoAttrKey,
                                                                                   m_eRaptorAttributeSchemaVersion,
                                                                                   Attr1, Attr2, GroupID.ToString(), EffectiveOrCurrentDate.Date);
                            using (SqlConnection Conn = GetSQLConnection())
                            {
                                return DataAccessStatic.LookupAttributesByAttr1And2(Attr1, Attr2, GroupID, 
                                    Conn, m_eCurrentSchemaVersion, 
                                    EffectiveOrCurrentDate.Date, m_oCache, m_oCacheSettings);
                            }
                        },
                    DataAccessStatic.DictionaryToArray<string, string>,
                    DataAccessStatic.ArrayToDictionary<string, string>);
        }
  
        /// <summary>
        /// Retrieve the lookup Attribute.
        /// </summary>
        /// <param name="Attr1"></param>
        /// <param name="Attr2"></param>
        /// <param name="Attr3"></param>
        /// <param name="Group"></param>
        /// <returns></returns>
        public string LookupAttribute(string Attr1, string Attr2, string Attr3, string Group)
        {
            // The key includes the current culture's LCID because the result is translated, so
            // each language gets its own entry.
            return DataAccessStatic.RunCachedLookup<string>
                (
                    m_oCache,
                    m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.LookupAttribute,
                    string.Join("\0||\0", new object[] { Attr1, Attr2, Attr3, Group, EffectiveOrCurrentDate.Date.Ticks.ToString(),
                        System.Globalization.CultureInfo.CurrentCulture.LCID }),
                    () => LookupAttributeImplementation(Attr1, Attr2, Attr3, Group));
        }

        /// <summary>
        /// The meat of the LookupAttribute method that is cached.
        /// </summary>
        /// <param name="Attr1"></param>
        /// <param name="Attr2"></param>
        /// <param name="Attr3"></param>
        /// <param name="Group"></param>
        /// <returns></returns>
        private string LookupAttributeImplementation(string Attr1, string Attr2, string Attr3, string Group)
        {
            //attempt to init RaptorDB, if not done so already
            InitRaptorDB(false);

            //try lookup via raptorDB if its loaded, else use SQL Server
            if (m_bUseRaptorDB && m_oAttributeTableThreeAttrKey != null)
            {
                //optimize the lookup
                lock (m_sLocker)
                {
                    // The RaptorDB read holds the shared lock; the SQL path below does not.
                    return RaptorDataAccessStatic.LookupAttribute(m_oAttributeTableThreeAttrKey, m_eRaptorAttributeSchemaVersion, Attr1,
                                                                  Attr2, Attr3, Group,
                                                                  EffectiveOrCurrentDate.Date);
                }
            }
            else
            {
                //get as int
                int n;

                // Stays empty when Group is not an integer, and the empty value is still passed to
                // translation.
                string attributeValue = "";

                // Group is trimmed before parsing, so " 12 " becomes 12.
                if (int.TryParse(Group.Trim(), out n))
                {
                    using (SqlConnection pplusConn = GetSQLConnection())
                    {
                        // The parsed integer group goes to the shared static implementation, along
                        // with the cache objects it receives.
                        attributeValue = DataAccessStatic.LookupAttributesImplementation(pplusConn, null,
                            CurrentSchemaVersion, Attr1, Attr2, Attr3, n, EffectiveOrCurrentDate.Date,
                            m_oCache, m_oCacheSettings);
                    }
                }

                // Translate selected value
                attributeValue = TranslateMessage(attributeValue, string.Format("{0}_{1}", Group, attributeValue),
                    TranslationTables.ParadigmAttribute, "AttrValueTranslation");

                // The translation key is the group and the value joined by '_', for example
                // "12_Red".
                return attributeValue;
            }
        }

        #endregion
    }
}
