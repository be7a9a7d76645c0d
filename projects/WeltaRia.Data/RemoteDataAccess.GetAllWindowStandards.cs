/*
 * Reads window standards and looks up dimension-based prices and attribute values in SQL Server
 * for a data-access class. GetAllWindowStandards picks a stored procedure, inline SQL or a
 * two-argument overload based on the current schema version, then turns the reader rows into a
 * StandardList while holding m_sLocker. The price and attribute lookups work in stages: an exact
 * width-and-height match, then the WdsAndHeightNotLargerThanInput match, then a best fit. The best
 * fit is either one ranked query, when m_bNewDimPricingTable is set, or three candidate queries
 * ("old way") compared by how far they overshoot the input. Best-fit attribute results are
 * memoised in m_oDimAttrBestFitCache, and float entry points reject NaN and infinite sizes before
 * opening a connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Text;
using TormeVex;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Chooses the query path from m_eCurrentSchemaVersion. The tests run from the highest
        /// threshold down, so a version that passes the first test always takes the
        /// stored-procedure route, even if it would also pass the second.
        /// </summary>
        private ZALDETIAArrayList3 GetAllWindowStandards(int WID
                                                    , int SeriesID
                                                    , int ProductTypeID
                                                    , int ShapeID
                                                    , int BaseProductTypeID
                                                    , int ProductConfigID
                                                    , SqlConnection pplusConn)
        {
            string CmdString;

            // All six filter values go to the stored procedure as typed Int input parameters, so
            // no values are concatenated into SQL on this path.
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.SchemaSynonyms)
            {
                List<SqlParameter> oParameters = new List<SqlParameter>();

                CmdString = "GetAllWindowStandards";

                // The arguments are: size 0 (Int ignores size), not nullable, precision and scale
                // 0, then the source column name, the row version and the value.
                oParameters.Add(new SqlParameter("@WID", SqlDbType.Int, 0, ParameterDirection.Input, false, 0, 0, "WID", DataRowVersion.Default, WID));
                oParameters.Add(new SqlParameter("@SeriesID", SqlDbType.Int, 0, ParameterDirection.Input, false, 0, 0, "SeriesID", DataRowVersion.Default, SeriesID));
                oParameters.Add(new SqlParameter("@ProductTypeID", SqlDbType.Int, 0, ParameterDirection.Input, false, 0, 0, "ProductTypeID", DataRowVersion.Default, ProductTypeID));
                oParameters.Add(new SqlParameter("@ShapeID", SqlDbType.Int, 0, ParameterDirection.Input, false, 0, 0, "ShapeID", DataRowVersion.Default, ShapeID));
                oParameters.Add(new SqlParameter("@BaseProductTypeID", SqlDbType.Int, 0, ParameterDirection.Input, false, 0, 0, "BaseProductTypeID", DataRowVersion.Default, BaseProductTypeID));
                oParameters.Add(new SqlParameter("@ProductConfigID", SqlDbType.Int, 0, ParameterDirection.Input, false, 0, 0, "ProductConfigID", DataRowVersion.Default, ProductConfigID));

                return GetAllWindowStandards(CmdString, oParameters, CommandType.StoredProcedure, pplusConn);
            }
            else if (m_eCurrentSchemaVersion >= DBSchemaVersions.SchemaCapacitySchema)
            {
                // The integers are concatenated straight into the text. Groups whose
                // ProductConfigID is NULL match any config as well as the requested one, and rows
                // are sorted by Name so the list comes back in alphabetical order.
                CmdString = "SELECT WindowStandards.* FROM WindowStandards WITH (NOLOCK) INNER JOIN WindowStandardGroups WITH (NOLOCK) on WindowStandardGroups.GroupID = WindowStandards.GroupID WHERE WindowStandards.WID = " + WID.ToString() + " AND WindowStandardGroups.SeriesID = " + SeriesID.ToString() + " AND WindowStandardGroups.ProductTypeID = " + ProductTypeID.ToString() + " AND WindowStandardGroups.ShapeID = " + ShapeID.ToString() + " AND WindowStandardGroups.BaseProductTypeID = " + BaseProductTypeID.ToString() + " AND (WindowStandardGroups.ProductConfigID = " + ProductConfigID.ToString() + " OR WindowStandardGroups.ProductConfigID IS NULL) ORDER BY WindowStandards.Name";

                // No parameter list is passed, so the executing overload skips its parameter loop.
                return GetAllWindowStandards(CmdString, null, CommandType.Text, pplusConn);
            }
            else
            {
                // Schemas below SchemaCapacitySchema pass only WID and the connection to the
                // two-argument overload.
                return GetAllWindowStandards(WID, pplusConn);
            }

        }

        /// <summary>
        /// Runs the given command on the caller's connection and builds one Standard per row. It
        /// holds m_sLocker for the whole read, so it is serialized with LookupDimAttr, which takes
        /// the same lock. A result with no rows returns an empty list.
        /// </summary>
        private ZALDETIAArrayList3 GetAllWindowStandards(string CmdString, List<SqlParameter> Parameters, CommandType zendeToType, SqlConnection pplusConn)
        {
            lock (m_sLocker)
            {
                StandardList list = new StandardList();
                Standard aStandard;
                double TempValue;

                using (SqlCommand Cmd = new SqlCommand(CmdString, pplusConn))
                {
                    Cmd.CommandType = zendeToType;

                    if (Parameters != null)
                    {
                        foreach (SqlParameter aParam in Parameters)
                        {
                            // A SqlParameter can belong to only one SqlParameterCollection. The
                            // list passed in must therefore be fresh for each command, as the
                            // schema-dispatch overload makes it.
                            Cmd.Parameters.Add(aParam);
                        }
                    }

                    using (SqlDataReader rdr = Cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            aStandard = new Standard();

                            // The value is unboxed as double and then narrowed to float, so the
                            // column must be a SQL float. The reader indexer falls back to a
                            // case-insensitive name match, which is why "height" finds the column.
                            if (rdr["height"] != DBNull.Value)
                            {
                                TempValue = (double)rdr["height"];
                                aStandard.Height = (float)TempValue;
                            }

                            if (rdr["Width"] != DBNull.Value)
                            {
                                TempValue = (double)rdr["Width"];
                                aStandard.Width = (float)TempValue;
                            }

                            if (rdr["StandardID"] != DBNull.Value)
                            {
                                aStandard.ID = (Guid)rdr["StandardID"];
                            }

                            if (rdr["Name"] != DBNull.Value)
                            {
                                aStandard.Name = (string)rdr["Name"];
                            }

                            // Each standard starts as Width_x_Height and visible. The try block
                            // below can only change visibility and GroupID.
                            aStandard.standardType = StandardTypes.Width_x_Height;
                            aStandard.Visible = true;

                            // HashValue has no DBNull check and is outside the try.
                            // Convert.ToInt32 throws on DBNull, and that exception propagates out
                            // of the method, so every row needs a non-null HashValue.
                            aStandard.HashCode = Convert.ToInt32(rdr["HashValue"]);

                            // Reading a column the result set lacks throws. The catch then keeps
                            // the row and forces it visible. Any GroupID read before the failure
                            // is kept.
                            try
                            {
                                if (rdr["GroupID"] != DBNull.Value)
                                {
                                    aStandard.GroupID = (Guid)rdr["GroupID"];
                                }

                                if (rdr["VisibleInConfigurator"] != DBNull.Value)
                                {
                                    // Only an int value of exactly 1 shows the standard. For
                                    // example, 0 or 2 hides it. A value that is not an int fails
                                    // the cast and, through the catch, leaves the standard
                                    // visible.
                                    if ((int)rdr["VisibleInConfigurator"] == 1)
                                    {
                                        aStandard.Visible = true;
                                    }
                                    else
                                    {
                                        aStandard.Visible = false;
                                    }
                                }
                            }
                            catch
                            {
                                /// This is a new field and the stored procedure may or may not return it,
                                /// in either case return the standard.
                                aStandard.Visible = true;
                            }

                            list.Add(aStandard);
                        }
                    }
                }

                return list;
            }
        } // END -- GetAllWindowStandards

        /// <summary>
        /// Runs one dimpricing query for a single rounding mode and returns the first row's price,
        /// width and height. The generic T lets the float and string callers bind their dimensions
        /// directly as parameter values. When no row matches, all three outputs stay
        /// float.MaxValue, which acts as a sentinel in the caller's comparison.
        /// </summary>
        private void LookupPricingDimBestFitOldWayData<T>(
            SqlConnection pplusConn,
            string PriceCode,
            string PriceGroup,
            T Width,
            T Height,
            PricingReturnCodes RoundType,
            bool ByHeight,
            out float PriceValue,
            out float WidthValue,
            out float HeightValue
        )
        {
            PriceValue = float.MaxValue;
            WidthValue = float.MaxValue;
            HeightValue = float.MaxValue;

            string sSQLCommand = "SELECT price, width, height FROM dimpricing  WITH (NOLOCK) "
                                    + "WHERE pricecode = @PriceCode "
                                    + "AND groupid = @GroupID ";

            string sWidthOperator, sHeightOperator;

            // GetRoundTypeOperators supplies the comparison operator text for width and height,
            // which is concatenated into the WHERE clause. The values themselves stay
            // parameterized.
            DataAccessStatic.GetRoundTypeOperators(RoundType, out sWidthOperator, out sHeightOperator);

            sSQLCommand += "AND width " + sWidthOperator + " @Width "
                        + "AND height " + sHeightOperator + " @Height ";

            // Only the first row is read, so the sort order decides which candidate wins. ByHeight
            // ranks by height first, otherwise by width first.
            sSQLCommand += "ORDER BY " + (ByHeight ? "height,width" : "width,height");

            SqlCommand cmd = new SqlCommand(sSQLCommand, pplusConn);
            cmd.CommandType = CommandType.Text;
            cmd.Parameters.Add("@PriceCode", SqlDbType.VarChar);
            cmd.Parameters.Add("@GroupID", SqlDbType.Int);
            cmd.Parameters.Add("@Width", SqlDbType.Float);
            cmd.Parameters.Add("@Height", SqlDbType.Float);

            // PriceCode must not be null, because Trim is called on it. A blank code binds NULL,
            // and under the default ANSI_NULLS setting "pricecode = NULL" is never true, so no row
            // returns and the MaxValue outputs stand.
            if (PriceCode.Trim().Length == 0)
            {
                cmd.Parameters["@PriceCode"].Value = System.DBNull.Value;
            }
            else
            {
                cmd.Parameters["@PriceCode"].Value = PriceCode;
            }

            // PriceGroup is a string bound to an Int parameter and is converted when the command
            // runs, so it must hold an integer.
            cmd.Parameters["@GroupID"].Value = PriceGroup;
            // String dimensions are left for SqlClient to convert to Float at execution time.
            cmd.Parameters["@Width"].Value = Width;
            cmd.Parameters["@Height"].Value = Height;

            using (SqlDataReader rdr = cmd.ExecuteReader())
            {
                if (rdr.Read())
                {
                    // GetDouble requires non-null SQL float values in all three columns.
                    PriceValue = (float)rdr.GetDouble(0);

                    // The matched dimensions are returned so the caller can measure how far each
                    // candidate overshoots the requested size.
                    WidthValue = Convert.ToSingle(rdr.GetDouble(1));
                    HeightValue = Convert.ToSingle(rdr.GetDouble(2));
                }
            }
        }

        /// <summary>
        /// Runs three candidate lookups and returns the price of the one with the smallest combined
        /// width-plus-height difference from the input. ReturnCode is only written when a candidate
        /// is chosen.
        /// </summary>
        private float? LookupPricingDimBestFitOldWay(
            SqlConnection pplusConn,
            string PriceCode,
            string PriceGroup,
            float Width,
            float Height,
            ref PricingReturnCodes ReturnCode,
            int priceBook)
        {
            float? srPricing = null;

            float priceWds, widthWds, heightWds, priceHds, widthHds, heightHds, priceWnhi, widthWnhi, heightWnhi;

            // Candidates are named by their suffix. Wds uses SmallestWidthAndHeight sorted width
            // first. Hds and Wnhi both use NotLargerThanNextLargest, sorted width first and height
            // first respectively.
            LookupPricingDimBestFitOldWayData(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.SmallestWidthAndHeight, false, out priceWds, out widthWds, out heightWds);

            LookupPricingDimBestFitOldWayData(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, false, out priceHds, out widthHds, out heightHds);

            LookupPricingDimBestFitOldWayData(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, true, out priceWnhi, out widthWnhi, out heightWnhi);

            // The delta is (found width − input width) + (found height − input height). For
            // example, with input 30×40, a row of 32×44 gives 6 and a row of 36×41 gives 7. A
            // candidate smaller than the input would give a negative delta and win.
            float deltaHds = widthHds - Width + (heightHds - Height);
            float deltaWnhi = widthWnhi - Width + (heightWnhi - Height);
            float deltaWds = widthWds - Width + (heightWds - Height);

            float smallestDelta = float.MaxValue;

            // A candidate with no row has delta MaxValue + MaxValue, which overflows to +Infinity
            // and is never below the starting MaxValue. If all three miss, no branch below
            // matches, so the method returns null and ReturnCode is unchanged.
            if (deltaHds < smallestDelta) { smallestDelta = deltaHds; }
            if (deltaWnhi < smallestDelta) { smallestDelta = deltaWnhi; }
            if (deltaWds < smallestDelta) { smallestDelta = deltaWds; }

            // Ties are settled by the order of these checks: Hds, then Wnhi, then Wds. For
            // example, Hds = 6 and Wds = 6 picks the Hds price with NotLargerThanNextLargest.
            if (smallestDelta == deltaHds)
            {
                srPricing = priceHds; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWnhi)
            {
                srPricing = priceWnhi; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWds)
            {
                srPricing = priceWds; ReturnCode = PricingReturnCodes.SmallestWidthAndHeight;
            }

            return srPricing;
        }

        /// <summary>
        /// This overload follows the float version step for step. The raw strings are bound to the
        /// queries, and the deltas use float.Parse, which reads the current culture and throws
        /// FormatException on non-numeric text.
        /// </summary>
        private float? LookupPricingDimBestFitOldWay(
            SqlConnection pplusConn,
            string PriceCode,
            string PriceGroup,
            string Width,
            string Height,
            ref PricingReturnCodes ReturnCode,
            int priceBook)
        {
            float? srPricing = null;
            float priceWds, widthWds, heightWds, priceHds, widthHds, heightHds, priceWnhi, widthWnhi, heightWnhi;

            LookupPricingDimBestFitOldWayData(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.SmallestWidthAndHeight, false, out priceWds, out widthWds, out heightWds);

            LookupPricingDimBestFitOldWayData(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, false, out priceHds, out widthHds, out heightHds);

            LookupPricingDimBestFitOldWayData(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, true, out priceWnhi, out widthWnhi, out heightWnhi);

            // Each dimension is parsed again for each delta. The strings must be in the current
            // culture's number format, so "30.5" only parses where '.' is the decimal separator.
            float deltaHds = widthHds - float.Parse(Width) + (heightHds - float.Parse(Height));
            float deltaWnhi = widthWnhi - float.Parse(Width) + (heightWnhi - float.Parse(Height));
            float deltaWds = widthWds - float.Parse(Width) + (heightWds - float.Parse(Height));

            float smallestDelta = float.MaxValue;

            if (deltaHds < smallestDelta) { smallestDelta = deltaHds; }
            if (deltaWnhi < smallestDelta) { smallestDelta = deltaWnhi; }
            if (deltaWds < smallestDelta) { smallestDelta = deltaWds; }

            if (smallestDelta == deltaHds)
            {
                srPricing = priceHds; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWnhi)
            {
                srPricing = priceWnhi; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWds)
            {
                srPricing = priceWds; ReturnCode = PricingReturnCodes.SmallestWidthAndHeight;
            }

            return srPricing;
        }

        /// <summary>
        /// Applies the same three-candidate, smallest-overshoot selection to dimattrpricing and
        /// returns the chosen attribute text. If every candidate misses, the infinite deltas leave
        /// AttrValue null.
        /// </summary>
        private String LookupDimAttrBestFitOldWay(
            SqlConnection pplusConn,
            string Code,
            string Group,
            float Width,
            float Height,
            ref PricingReturnCodes ReturnCode)
        {
            String AttrValue = null;

            String wdsAttrValue, hdsAttrValue, wnhiAttrValue;
            float widthWds, heightWds, widthHds, heightHds, widthWnhi, heightWnhi;

            LookupDimAttrBestFitOldWayData(pplusConn, Code, Group, Width, Height, PricingReturnCodes.SmallestWidthAndHeight, false, out wdsAttrValue, out widthWds, out heightWds);

            LookupDimAttrBestFitOldWayData(pplusConn, Code, Group, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, false, out hdsAttrValue, out widthHds, out heightHds);

            LookupDimAttrBestFitOldWayData(pplusConn, Code, Group, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, true, out wnhiAttrValue, out widthWnhi, out heightWnhi);

            float deltaHds = widthHds - Width + (heightHds - Height);
            float deltaWnhi = widthWnhi - Width + (heightWnhi - Height);
            float deltaWds = widthWds - Width + (heightWds - Height);

            float smallestDelta = float.MaxValue;

            if (deltaHds < smallestDelta) { smallestDelta = deltaHds; }
            if (deltaWnhi < smallestDelta) { smallestDelta = deltaWnhi; }
            if (deltaWds < smallestDelta) { smallestDelta = deltaWds; }

            if (smallestDelta == deltaHds)
            {
                AttrValue = hdsAttrValue; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWnhi)
            {
                AttrValue = wnhiAttrValue; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWds)
            {
                AttrValue = wdsAttrValue; ReturnCode = PricingReturnCodes.SmallestWidthAndHeight;
            }

            return AttrValue;
        }

        /// <summary>
        /// This is the string form of the attribute best fit. The deltas use current-culture
        /// float.Parse, while the query helper below parses the same strings with the invariant
        /// culture.
        /// </summary>
        private String LookupDimAttrBestFitOldWay(
            SqlConnection pplusConn,
            string Code,
            string Group,
            string Width,
            string Height,
            ref PricingReturnCodes ReturnCode)
        {
            String AttrValue = null;

            String wdsAttrValue, hdsAttrValue, wnhiAttrValue;
            float widthWds, heightWds, widthHds, heightHds, widthWnhi, heightWnhi;

            LookupDimAttrBestFitOldWayData(pplusConn, Code, Group, Width, Height, PricingReturnCodes.SmallestWidthAndHeight, false, out wdsAttrValue, out widthWds, out heightWds);

            LookupDimAttrBestFitOldWayData(pplusConn, Code, Group, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, false, out hdsAttrValue, out widthHds, out heightHds);

            LookupDimAttrBestFitOldWayData(pplusConn, Code, Group, Width, Height, PricingReturnCodes.NotLargerThanNextLargest, true, out wnhiAttrValue, out widthWnhi, out heightWnhi);

            float deltaHds = widthHds - float.Parse(Width) + (heightHds - float.Parse(Height));
            float deltaWnhi = widthWnhi - float.Parse(Width) + (heightWnhi - float.Parse(Height));
            float deltaWds = widthWds - float.Parse(Width) + (heightWds - float.Parse(Height));

            float smallestDelta = float.MaxValue;

            if (deltaHds < smallestDelta) { smallestDelta = deltaHds; }
            if (deltaWnhi < smallestDelta) { smallestDelta = deltaWnhi; }
            if (deltaWds < smallestDelta) { smallestDelta = deltaWds; }

            if (smallestDelta == deltaHds)
            {
                AttrValue = hdsAttrValue; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWnhi)
            {
                AttrValue = wnhiAttrValue; ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
            }
            else if (smallestDelta == deltaWds)
            {
                AttrValue = wdsAttrValue; ReturnCode = PricingReturnCodes.SmallestWidthAndHeight;
            }

            return AttrValue;
        }

        /// <summary>
        /// Attribute counterpart of LookupPricingDimBestFitOldWayData. A miss leaves AttrValue as
        /// String.Empty and both dimensions as float.MaxValue, so the caller's delta for that
        /// candidate becomes infinite.
        /// </summary>
        private void LookupDimAttrBestFitOldWayData<T>(
            SqlConnection pplusConn,
            string Code,
            string Group,
            T Width,
            T Height,
            PricingReturnCodes RoundType,
            bool ByHeight,
            out String AttrValue,
            out float WidthValue,
            out float HeightValue
            )
        {
            AttrValue = String.Empty;
            WidthValue = float.MaxValue;
            HeightValue = float.MaxValue;

            string sSQLCommand = "SELECT AttrValue, Width, Height FROM dimattrpricing WITH (NOLOCK) ";
            sSQLCommand += "WHERE code = @Code AND groupid = @GroupID ";

            String WidthOperator, HeightOperator;

            DataAccessStatic.GetRoundTypeOperators(RoundType, out WidthOperator, out HeightOperator);

            sSQLCommand += "AND width " + WidthOperator + " @Width "
                        + "AND height " + HeightOperator + " @Height";

            // Only the first row is read, so this ordering decides the candidate, as in the
            // pricing helper.
            sSQLCommand += " ORDER BY " + (ByHeight ? "Height,Width" : "Width,Height");

            SqlCommand cmd = new SqlCommand(sSQLCommand, pplusConn);
            cmd.CommandType = CommandType.Text;
            // A null Code binds as an empty string rather than NULL, so it still takes part in the
            // equality test.
            cmd.Parameters.Add("@Code", SqlDbType.VarChar).Value = Code ?? String.Empty;
            cmd.Parameters.Add("@GroupID", SqlDbType.Int).Value = Group;
            // The dimension is round-tripped through invariant-culture text to a double. A float
            // 30.1f becomes "30.1" and then 30.1, not 30.100000381. A string input is parsed
            // as-is, so it must use '.' as the decimal separator.
            cmd.Parameters.Add("@Width", SqlDbType.Float).Value = double.Parse(Convert.ToString(Width, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture);
            cmd.Parameters.Add("@Height", SqlDbType.Float).Value = double.Parse(Convert.ToString(Height, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture);

            using (SqlDataReader rdr = cmd.ExecuteReader())
            {
                if (rdr.Read())
                {
                    // GetString throws if AttrValue is NULL in the matched row.
                    AttrValue = rdr.GetString(0);
                    WidthValue = Convert.ToSingle(rdr.GetDouble(1));
                    HeightValue = Convert.ToSingle(rdr.GetDouble(2));
                }
            }
        }

        /// <summary>
        /// Price lookup in up to three stages, each run only while no value has been found. It
        /// returns 999999.0f when nothing matches, with ReturnCode left at NotFoundInTable unless a
        /// stage changed it.
        /// </summary>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            // Prevent possible problems caused by floats with decimal values (e.g. 0/0) will be NaNs
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                // NaN or infinite sizes are refused before any connection is opened. The same
                // sentinel and code as a normal miss are returned.
                ReturnCode = PricingReturnCodes.NotFoundInTable;
                return 999999.0f;
            }

            using (SqlConnection pplusConn = GetSQLConnection())
            {
                // ReturnCode is reset so the caller sees NotFoundInTable if every stage misses.
                // Each stage may update it through ref.
                ReturnCode = PricingReturnCodes.NotFoundInTable;

                float? RetVal = LookupPricingDimSingle<float>(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ExactWidthAndHeight, priceBook, bizSegment, false, ref ReturnCode);

                // Then try the WdsAndHeightNotLargerThanInput case
                if (!RetVal.HasValue)
                {
                    RetVal = LookupPricingDimSingle<float>(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.WdsAndHeightNotLargerThanInput, priceBook, bizSegment, false, ref ReturnCode);
                }

                // Peform the actual Best Fit Match
                if (!RetVal.HasValue)
                {
                    if (m_bNewDimPricingTable)
                    {
                        // The total passed is the plain sum, for example 30 + 40 = 70.
                        RetVal = LookupPricingDimBestFitMatch(pplusConn, PriceCode, PriceGroup, Width, Height, (Width + Height), priceBook, bizSegment, ref ReturnCode);
                    }
                    else
                    {
                        // Without the new table flag, the three-query comparison decides the
                        // price, and priceBook and bizSegment are not passed on.
                        RetVal = LookupPricingDimBestFitOldWay(pplusConn, PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
                    }
                }

                // Callers can tell a miss from a real price only by this 999999.0f sentinel or by
                // ReturnCode.
                return (RetVal.HasValue ? RetVal.Value : 999999.0f);
            }
        }

        /// <summary>
        /// Defaults to an empty business segment.
        /// </summary>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook, string.Empty);
        }

        /// <summary>
        /// Defaults to price book 0 and an empty business segment.
        /// </summary>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, 0);
        }

        /// <summary>
        /// The string form has no NaN or infinity guard. On the new-table path, double.Parse uses
        /// the current culture and throws FormatException on text that is not a number.
        /// </summary>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            using (SqlConnection pplusConn = GetSQLConnection())
            {
                ReturnCode = PricingReturnCodes.NotFoundInTable;

                // First try the MatchingWidthAndHeight case
                float? RetVal = LookupPricingDimSingle(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ExactWidthAndHeight, priceBook, bizSegment, false, ref ReturnCode);

                // Then try the WdsAndHeightNotLargerThanInput case
                if (!RetVal.HasValue)
                {
                    RetVal = LookupPricingDimSingle(pplusConn, PriceCode, PriceGroup, Width, Height, PricingReturnCodes.WdsAndHeightNotLargerThanInput, priceBook, bizSegment, false, ref ReturnCode);
                }

                // Peform the actual Best Fit Match
                if (!RetVal.HasValue)
                {
                    if (m_bNewDimPricingTable)
                    {
                        // The explicit type arguments are string for the dimensions and double for
                        // the total.
                        RetVal = LookupPricingDimBestFitMatch<string, double>(pplusConn, PriceCode, PriceGroup, Width, Height, (double.Parse(Width) + double.Parse(Height)), priceBook, bizSegment, ref ReturnCode);
                    }
                    else
                    {
                        RetVal = LookupPricingDimBestFitOldWay(pplusConn, PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
                    }
                }

                return (RetVal.HasValue ? RetVal.Value : 999999.0f);
            }
        }

        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook, string.Empty);
        }

        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, 0);
        }

        /// <summary>
        /// Finds the attribute row with the smallest TotalWidthAndHeight whose width, height and
        /// total are all at least the input. The result, including a null miss, is cached under a
        /// key built from the arguments. A cached miss returns null without changing ReturnCode.
        /// </summary>
        private String LookupDimAttrBestFitMatch<T>(SqlConnection pplusConn, String Code, String Group, T Width, T Height, double TotalDimensions, string bizSegment, ref PricingReturnCodes ReturnCode)
        {
            String sRetVal = null;

            // build a key from the parameters passed in
            String key = Code + " | " + Group + " | " + Width.ToString() + " | " + Height.ToString() + " | " + TotalDimensions.ToString() + " | " + bizSegment;

            if (m_oDimAttrBestFitCache.ContainsKey(key))
            {
                sRetVal = m_oDimAttrBestFitCache[key];
                if (sRetVal != null)
                {
                    ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
                }
            }
            else
            {
                SqlCommand cmd = new SqlCommand();

                // We want to find an attrValue that is greater than, or equal to, input width and height
                string strSQL = "SELECT TOP 1 AttrValue FROM dimattrpricing WITH (NOLOCK) ";

                // The productgroups join is only added when the schema has product groups, because
                // the date filters below reference pg.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.SchemaProdGroups)
                {
                    strSQL += "LEFT OUTER JOIN productgroups pg WITH (NOLOCK) ON pg.id = ProdGroupID ";
                }

                strSQL += "WHERE code = @Code AND groupid = @GroupID";

                // Schemas from SchemaRaptorDB on bind Code as NVarChar, and older ones as VarChar.
                cmd.Parameters.Add("@Code", m_eCurrentSchemaVersion >= DBSchemaVersions.SchemaRaptorDB ? SqlDbType.NVarChar : SqlDbType.VarChar).Value = Code;
                cmd.Parameters.Add("@GroupID", SqlDbType.Int).Value = Group;

                // See if we are dealing with floats or strings
                bool bIsFloat = Width as float? != null;
                // Floats are written with the invariant culture so the invariant double.Parse
                // below accepts them. For example, 30.5f becomes "30.5". Strings are passed
                // through unchanged and must already be in that form.
                String WidthString = bIsFloat ? Convert.ToSingle(Width).ToString(CultureInfo.InvariantCulture) : Width.ToString();
                String HeightString = bIsFloat ? Convert.ToSingle(Height).ToString(CultureInfo.InvariantCulture) : Height.ToString();
                // The total is concatenated into the SQL text, so it is formatted invariantly.
                // Under a comma-decimal culture, 70,5 would otherwise break the statement.
                String TotalDimensionsString = TotalDimensions.ToString(CultureInfo.InvariantCulture);

                strSQL += " AND width >= @Width AND height >= @Height AND TotalWidthAndHeight >= " + TotalDimensionsString;
                cmd.Parameters.Add("@Width", SqlDbType.Float).Value = double.Parse(WidthString, NumberStyles.Float, CultureInfo.InvariantCulture);
                cmd.Parameters.Add("@Height", SqlDbType.Float).Value = double.Parse(HeightString, NumberStyles.Float, CultureInfo.InvariantCulture);

                if (m_eCurrentSchemaVersion >= DBSchemaVersions.SchemaProdGroups)
                {
                    // Rows tagged with the requested segment, with a blank segment or with no
                    // segment all qualify.
                    strSQL += " and (BizSegment = @BizSegment or BizSegment = '' or BizSegment is null)";
                    strSQL += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) and (pg.StartQuoteDate <= @EffectiveDate or pg.StartQuoteDate is null) and (pg.StopQuoteDate >= @EffectiveDate or pg.StopQuoteDate is null) ";
                    // TOP 1 takes the smallest total first. Ties go to the latest product-group
                    // start date, then to the latest effective date.
                    strSQL += " order by TotalWidthAndHeight ASC, pg.StartQuoteDate DESC, EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@BizSegment", bizSegment ?? String.Empty));
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }
                else if (m_eCurrentSchemaVersion >= DBSchemaVersions.SchemaENH89067)  // If the schema includes BizSegment and EffectiveDate
                {
                    strSQL += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) ";
                    strSQL += " order by TotalWidthAndHeight ASC, EffectiveDate DESC";
                    cmd.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
                }
                else
                {
                    strSQL += " order by TotalWidthAndHeight ASC";
                }

                cmd.CommandText = strSQL;
                cmd.Connection = pplusConn;
                cmd.CommandType = CommandType.Text;

                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    if (rdr.Read())
                    {
                        // ReturnCode changes only on a hit, and GetString throws if AttrValue is
                        // NULL.
                        sRetVal = rdr.GetString(0);
                        ReturnCode = PricingReturnCodes.NotLargerThanNextLargest;
                    }
                }

                // Misses are cached as null, so a repeated miss does not query the database again.
                m_oDimAttrBestFitCache.Add(key, sRetVal);
            }

            return sRetVal;
        }

        /// <summary>
        /// Attribute lookup with the same stages as the price lookup. Unlike the price version,
        /// each stage is gated on ReturnCode rather than on a null result, and a complete miss
        /// returns an empty string.
        /// </summary>
        public string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, string bizSegment)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.NotFoundInTable;
                return string.Empty;
            }

            using (SqlConnection pplusConn = GetSQLConnection())
            {
                ReturnCode = PricingReturnCodes.NotFoundInTable;
                // Limitation checking is off here, so IsLimitation is only a required ref
                // argument.
                bool IsLimitation = false;

                String AttrValue = LookupDimAttrSingle(pplusConn, Code, Group, Width, Height, PricingReturnCodes.ExactWidthAndHeight, bizSegment, false, ref ReturnCode, false, ref IsLimitation);

                // Because the test uses ReturnCode, an attribute that is found but has empty text
                // still ends the search.
                if (ReturnCode == PricingReturnCodes.NotFoundInTable)
                {
                    AttrValue = LookupDimAttrSingle(pplusConn, Code, Group, Width, Height, PricingReturnCodes.WdsAndHeightNotLargerThanInput, bizSegment, false, ref ReturnCode, false, ref IsLimitation);
                }

                if (ReturnCode == PricingReturnCodes.NotFoundInTable)
                {
                    if (m_bNewDimPricingTable)
                    {
                        // The float total is widened to double, for example 30.5 + 40 = 70.5.
                        AttrValue = LookupDimAttrBestFitMatch<float>(pplusConn, Code, Group, Width, Height, (Width + Height), bizSegment, ref ReturnCode);
                    }
                    else
                    {
                        AttrValue = LookupDimAttrBestFitOldWay(pplusConn, Code, Group, Width, Height, ref ReturnCode);
                    }
                }

                return (AttrValue != null ? AttrValue : String.Empty);
            }
        }

        public string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttrBestFit(Code, Group, Width, Height, ref ReturnCode, string.Empty);
        }

        /// <summary>
        /// String form without a NaN guard. The new-table path parses the sizes with the current
        /// culture.
        /// </summary>
        public string LookupDimAttrBestFit(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, string bizSegment)
        {
            using (SqlConnection pplusConn = GetSQLConnection())
            {
                ReturnCode = PricingReturnCodes.NotFoundInTable;
                bool IsLimitation = false;
                // First try the MatchingWidthAndHeight case
                String AttrValue = LookupDimAttrSingle(pplusConn, Code, Group, Width, Height, PricingReturnCodes.ExactWidthAndHeight, bizSegment, false, ref ReturnCode, false, ref IsLimitation);

                // Then try the WdsAndHeightNotLargerThanInput case
                if (ReturnCode == PricingReturnCodes.NotFoundInTable)
                {
                    AttrValue = LookupDimAttrSingle(pplusConn, Code, Group, Width, Height, PricingReturnCodes.WdsAndHeightNotLargerThanInput, bizSegment, false, ref ReturnCode, false, ref IsLimitation);
                }

                // Peform the actual Best Fit Match
                if (ReturnCode == PricingReturnCodes.NotFoundInTable)
                {
                    if (m_bNewDimPricingTable)
                    {
                        // double.Parse throws FormatException here if either size is not a number
                        // in the current culture.
                        AttrValue = LookupDimAttrBestFitMatch<string>(pplusConn, Code, Group, Width, Height, (double.Parse(Width) + double.Parse(Height)), bizSegment, ref ReturnCode);
                    }
                    else
                    {
                        AttrValue = LookupDimAttrBestFitOldWay(pplusConn, Code, Group, Width, Height, ref ReturnCode);
                    }
                }

                return (AttrValue != null ? AttrValue : String.Empty);
            }
        }

        public string LookupDimAttrBestFit(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttrBestFit(Code, Group, Width, Height, ref ReturnCode, string.Empty);
        }

        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool CheckForLimitation, ref bool IsLimitation)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, bizSegment, CheckForLimitation, ref IsLimitation, false);
        }
        /// <summary>
        /// Tries each rounding mode in the order that DetermineRoundingOrderOfPrecedence gives for
        /// roundFirst and stops at the first mode that sets ReturnCode to something other than
        /// NotFoundInTable. It can translate the found value using the product group reported by
        /// that lookup.
        /// </summary>
        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool CheckForLimitation, ref bool IsLimitation, bool IsMessageNeedToTranslate)
        {
            // The lock is shared with GetAllWindowStandards. Monitor locks are re-entrant, so code
            // called from here on the same thread can take m_sLocker again.
            lock (m_sLocker)
            {
                ReturnCode = PricingReturnCodes.NotFoundInTable;
                bool round1_4 = false;

                // determine the rounding order of precedence by round order type (default is width then height)
                PricingReturnCodes[] OrderOfPrecedence;
                // Besides the order, this returns the round1_4 flag, which is passed to every
                // single lookup in the loop.
                DataAccessStatic.DetermineRoundingOrderOfPrecedence(roundFirst, out OrderOfPrecedence, out round1_4);
                String AttrValue = null;

                using (SqlConnection pplusConn = GetSQLConnection())
                {
                    // ProdGroupID stays Guid.Empty until a lookup fills it through ref. It is only
                    // read after a successful match.
                    Guid ProdGroupID = Guid.Empty;
                    // based on round order precedence, look for match
                    foreach (PricingReturnCodes ReturnCodeInLoop in OrderOfPrecedence)
                    {
                        AttrValue = LookupDimAttrSingle(pplusConn, Code, Group, Width, Height, ReturnCodeInLoop, bizSegment, round1_4, ref ReturnCode, CheckForLimitation, ref IsLimitation, ref ProdGroupID);

                        if (ReturnCode != PricingReturnCodes.NotFoundInTable)
                        {
                            if (IsMessageNeedToTranslate == false)
                                break;
                            // The group id, as text, is the translation key into
                            // ProdGroupOptionAttr for the AttrValue column.
                            AttrValue = TranslateMessage(AttrValue, ProdGroupID.ToString(), TranslationTables.ProdGroupOptionAttr, "AttrValue");
                            break;
                        }
                    }
                }

                return (AttrValue != null ? AttrValue : String.Empty);
            }
        }

        /// <summary>
        /// Defaults to no limitation check and no translation.
        /// </summary>
        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment)
        {
            bool bIsLimitation = false;
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, bizSegment, false, ref bIsLimitation);
        }

        /// <summary>
        /// Same as above but lets the caller ask for translation.
        /// </summary>
        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool IsMessageNeedToTranslate)
        {
            bool bIsLimitation = false;
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, bizSegment, false, ref bIsLimitation, IsMessageNeedToTranslate);
        }

        /// <summary>
        /// Defaults to an empty business segment.
        /// </summary>
        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, string.Empty);
        }

        /// <summary>
        /// Defaults to rounding width first.
        /// </summary>
        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, RoundFirst.Width);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, bizSegment, false);
        }
        /// <summary>
        /// The floats are turned into invariant strings, so 30.5f becomes "30.5", and the string
        /// overload does the work. NaN and infinity are refused first with NotFoundInTable and an
        /// empty result.
        /// </summary>
        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool IsMessageNeedToTranslate)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.NotFoundInTable;
                return string.Empty;
            }
            return LookupDimAttr(Code, Group, Width.ToString(CultureInfo.InvariantCulture), Height.ToString(CultureInfo.InvariantCulture), ref ReturnCode, roundFirst, bizSegment, IsMessageNeedToTranslate);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, string.Empty);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, RoundFirst.Width);
        }

        /// <summary>
        /// Forwards with false as the final flag. ReturnCode is taken by value here, so the caller
        /// never sees a changed code.
        /// </summary>
        public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupLimitationDimAttr(TableName, GroupID, Width, Height, ReturnCode, roundFirst, false);
        }
    }
}
