#region Using

using System;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using ZALDETIA.LocalDataAccess;
using System.Data.SqlServerCe;

using WeltaRia;
using TormeVex;
#endregion

namespace WeltaRia.Data
{
	/// <summary>
	/// Summary description for LocalDataAccess.
	/// </summary>
    public partial class LocalDataAccess : IAppDataAccess
    {
        #region Construction and Destruction

        private void InitRaptorDB(bool twoAttrKey)
        {
            // The fields passed by ref are updated in place by the static helper, so schema
            // version and looked-up tables persist on this instance between calls.
            DataAccessStatic.InitRaptorDB(twoAttrKey, m_oLocker, m_bUseRaptorDB, m_iPKVersion, m_oPKDLLList, m_iCurrentBrandID, m_lBrands, m_sConfiguratorPath, ref m_eRaptorAttributeSchemaVersion, ref m_bLookedUpRaptorTwoKeyDBInfo, ref m_oAttributeTableTwoAttrKey, ref m_bLookedUpRaptorThreeKeyDBInfo, ref m_oAttributeTableThreeAttrKey);
        }

        #endregion

        #region Data Access Methods

        #region Non-dimensional Pricing

        /// <summary>
        /// Gets a pricing call for a given pricecode and pricegroup.
        /// </summary>
        /// <param name="PriceCode">The pricecode to lookup.</param>
        /// <param name="PriceGroup">The pricegroup to lookup.</param>
        /// <returns>The price given the non-dimensional pricing.</returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook, string bizSegment)
        {
            // Holding m_oLocker for the whole call keeps trace start, query and trace end together
            // relative to other holders of the same lock.
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingNonDim");

                float fRet = DataAccessStatic.LookupPricingNonDim(pplusConn, false, m_ProviderType, m_eCurrentSchemaVersion, PriceCode, PriceGroup, priceBook, bizSegment, EffectiveOrCurrentDate);

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                return fRet;
            }
        }


        /// <summary>
        /// Gets a pricing call for a given pricecode and pricegroup.
        /// </summary>
        /// <param name="PriceCode">The pricecode to lookup.</param>
        /// <param name="PriceGroup">The pricegroup to lookup.</param>
        /// <returns>The price given the non-dimensional pricing.</returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook)
        {
            // No business segment: an empty string is passed on.
            return LookupPricingNonDim(PriceCode, PriceGroup, priceBook, string.Empty);
        }

        /// <summary>
        /// Gets a pricing call for a given pricecode and pricegroup.
        /// </summary>
        /// <param name="PriceCode">The pricecode to lookup.</param>
        /// <param name="PriceGroup">The pricegroup to lookup.</param>
        /// <returns>The price given the non-dimensional pricing.</returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup)
        {
            // Price book 0 is used when none is given.
            return LookupPricingNonDim(PriceCode, PriceGroup, 0);
        }
        #endregion

        #region Dimensional - Pricing

        /// <summary>
        /// Gets the pricing for a specific dimension.  This is intended to replicate
        /// the old pricing lookup code that was originally written in Visual Basic and
        /// used by Paradigm Plus.
        /// </summary>
        /// <param name="PriceCode">The price code to lookup.</param>
        /// <param name="PriceGroup">The price group to lookup.</param>
        /// <param name="Width">The width of the specific product.</param>
        /// <param name="Height">The height of the specific product.</param>
        /// <param name="ReturnCode">The return code from the pricing lookup.</param>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            // Rejects NaN and infinite sizes before tracing starts, so the trace is not left open.
            // 999999 is the same value returned on a miss.
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.NOTFOUND;
                return 999999;
            }

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingDimBestFit");
            ReturnCode = PricingReturnCodes.NOTFOUND;

            float? fRet;
            // Order of attempts: exact round-up with width priority, then with height priority,
            // then the best-fit search. Later steps run only while the result is still null.
            fRet = LookupPricingDimSingle<float>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ROUNDUP_WIDTH_PRIORITY, priceBook, bizSegment, false, ref ReturnCode);

            if (fRet == null)
                fRet = LookupPricingDimSingle<float>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ROUNDUP_HEIGHT_PRIORITY, priceBook, bizSegment, false, ref ReturnCode);

            if (fRet == null)
            {
                if (m_bNewDimPricingTable)
                {
                    // The total is the plain sum: 30 x 40 gives 70, and only rows with
                    // TotalWidthAndHeight >= 70 qualify.
                    fRet = LookupPricingDimBestFitMatch<float>(PriceCode, PriceGroup, Width, Height, Width + Height, priceBook, bizSegment, ref ReturnCode);
                }
                else
                {
                    fRet = LookupPricingDimBestFitOldWay(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
                }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            if (fRet == null)
            {
                // 999999 signals no price, and ReturnCode shows which step, if any, matched.
                // Callers should test ReturnCode rather than the amount.
                return 999999;
            }
            return (float)fRet;
        }


        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook, string.Empty);
        }

        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, 0);
        }

        /// <summary>
        /// This has no NaN guard like the float overload. Width and Height must parse as floats in
        /// the current culture, or float.Parse below throws FormatException.
        /// </summary>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingDimBestFit");

            ReturnCode = PricingReturnCodes.NOTFOUND;


            float? fRet = null;
            fRet = LookupPricingDimSingle<string>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ROUNDUP_WIDTH_PRIORITY, priceBook, bizSegment, false, ref ReturnCode);

            if (fRet == null)
                fRet = LookupPricingDimSingle<string>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ROUNDUP_HEIGHT_PRIORITY, priceBook, bizSegment, false, ref ReturnCode);

            if (fRet == null)
            {
                if (m_bNewDimPricingTable)
                {
                    // Parsed only for the total; the dimensions themselves are passed on as
                    // strings.
                    fRet = LookupPricingDimBestFitMatch<string>(PriceCode, PriceGroup, Width, Height, float.Parse(Width) + float.Parse(Height), priceBook, bizSegment, ref ReturnCode);
                }
                else
                {
                    fRet = LookupPricingDimBestFitOldWay(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
                }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            if (fRet == null)
            {
                return 999999;
            }
            return (float)fRet;

        }


        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook, string.Empty);
        }

        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, 0);
        }


        #endregion

        #region Dimensional - Attributes

        /// <summary>
        /// Best-fit lookup against the newer dimattrpricing layout: the smallest entry at least as
        /// large in width, height and their sum, filtered by segment and date where the schema has
        /// them.
        /// </summary>
        private string LookupDimAttrBestFitMatch<T>(string Code, string Group, T Width, T Height, double TotalDimensions, string bizSegment, ref PricingReturnCodes ReturnCode)
        {
            string strRet = null;
            // The key joins every input with " | ", so the same code, group, dimensions and
            // segment share one entry. The effective date is not part of it.
            string strCacheKey = Code + " | " + Group + " | " + Width.ToString() + " | " + Height.ToString() + " | " + TotalDimensions.ToString() + " | " + bizSegment;

            // Check the cache for the value
            if (m_oDimAttrBestFitCache.ContainsKey(strCacheKey))
            {
                strRet = m_oDimAttrBestFitCache[strCacheKey];
                // A cached null is a remembered miss. ReturnCode is left as the caller set it,
                // which is NOTFOUND from the best-fit callers.
                if (strRet != null)
                {
                    ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
                }
            }
            else
            {
                using (IDbCommand idbCommand = DBFactory.GetCommand(m_ProviderType))
                {
                    string strSQL = "SELECT ";
                    // Only OleDb gets TOP 1 and only MySQL gets LIMIT 1. Other providers return
                    // every fitting row and only the first is read, so the ORDER BY alone decides
                    // the result.
                    if (m_ProviderType == DataProviderType.OleDb)
                    {
                        strSQL += "TOP 1 ";   // Only return the closest match
                    }
                    strSQL += "AttrValue FROM dimattrpricing ";

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions._3024)
                    {
                        strSQL += "LEFT OUTER JOIN productgroups pg ON pg.id = dimattrpricing.ProdGroupID ";

                    }

                    // The '?' placeholders are positional. Parameters must be added in the same
                    // order they appear in the SQL: GroupID, then the three dimensions, then
                    // segment and dates.
                    strSQL += "WHERE code = '" + SafeString(Code) + "' AND groupid = ? ";
                    idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@GroupID", Group));

                    // Float dimensions are bound as parameters, except on MySQL. Otherwise they
                    // are inlined as text in the "r" round-trip format with the invariant culture,
                    // so the decimal separator is always '.' and 0.1f is written as 0.1.
                    bool bParam = (Width is float && m_ProviderType != DataProviderType.MySql);

                    string strDim1 = bParam ? "?" : Convert.ToSingle(Width).ToString("r", System.Globalization.CultureInfo.InvariantCulture);
                    string strDim2 = bParam ? "?" : Convert.ToSingle(Height).ToString("r", System.Globalization.CultureInfo.InvariantCulture);
                    // TotalDimensions arrives as a double and is narrowed to float before
                    // inlining. It is still bound as a double when parameterised.
                    string strTotalDim = bParam ? "?" : Convert.ToSingle(TotalDimensions).ToString("r", System.Globalization.CultureInfo.InvariantCulture);

                    strSQL += "AND width >= " + strDim1 + " AND height >= " + strDim2 + " AND TotalWidthAndHeight >= " + strTotalDim + " ";

                    if (bParam)
                    {
                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height", Height));
                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@TotalWidthAndHeight", TotalDimensions));
                    }
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions._3024)
                    {

                        // A row matches if its segment equals bizSegment or is blank or null, so
                        // segment-less rows apply to every segment.
                        strSQL += " and (BizSegment = ? or BizSegment = '' or BizSegment is null)";
                        strSQL += " and (EffectiveDate <= ? or EffectiveDate is null) and (pg.StartQuoteDate <= ? or pg.StartQuoteDate is null) and (pg.StopQuoteDate >= ? or pg.StopQuoteDate is null) ";
                        // The smallest fitting TotalWidthAndHeight wins. Ties go to the latest
                        // quote start and then the latest effective date. Because of the LEFT
                        // OUTER JOIN, rows without a product group have null pg dates and pass
                        // those date checks.
                        strSQL += " order by TotalWidthAndHeight, pg.StartQuoteDate DESC, EffectiveDate DESC";

                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@BizSegment", bizSegment ?? string.Empty));
                        // All three date checks compare against the same EffectiveOrCurrentDate.
                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));
                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StartQuoteDate", EffectiveOrCurrentDate));
                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@StopQuoteDate", EffectiveOrCurrentDate));
                    }
                    else if (m_eCurrentSchemaVersion >= DBSchemaVersions._2400)
                    {

                        strSQL += " and (EffectiveDate <= ? or EffectiveDate is null) ";
                        strSQL += " order by TotalWidthAndHeight ASC, EffectiveDate DESC";

                        idbCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@EffectiveDate", EffectiveOrCurrentDate));
                    }
                    else
                    {
                        // Support for upgraded 2.3 databases where the effective date was not added to the dimattrpricing table
                        strSQL += "order by TotalWidthAndHeight ASC";
                    }

                    if (m_ProviderType == DataProviderType.MySql)
                    {
                        strSQL += " LIMIT 1";   // Only return the closest match
                    }

                    // Make sure command is associated with connection
                    idbCommand.CommandText = strSQL;
                    idbCommand.Connection = pplusConn;
                    idbCommand.CommandType = CommandType.Text;

                    using (IDataReader reader = idbCommand.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            strRet = reader.GetString(0);
                            // This path reports BESTFIT_HEIGHT_PRIORITY for any match, whichever
                            // dimension decided it.
                            ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
                        }
                    }
                }

                // Misses are cached as null too, so a repeat request skips the query. If the query
                // throws, nothing is cached.
                m_oDimAttrBestFitCache.Add(strCacheKey, strRet);
            }

            return strRet;
        }

        /// <summary>
        /// Gets the dimensional attribute of a product with given dimensions.
        /// </summary>
        /// <param name="Code">The attribute code to look for.</param>
        /// <param name="Group">The group of the attribute.</param>
        /// <param name="Width">The width of the product (the x dimension).</param>
        /// <param name="Height">The height of the product (the y dimension).</param>
        /// <returns>The string value of the attribute.</returns>
        /// <remarks>This method differs from the GetDimAttr by being an 
        /// exact replication of the DimAttributeLookup of the Paradigm Plus
        /// application in Visual Basic.  It is slightly different in its
        /// interpretation of what roundtypes mean, and is probably more
        /// correct then GetDimAttr, but to prevent breaking existing code
        /// GetDimAttr will remain the same as old but a new method will
        /// be built that adheres to the more correct Paradigm Plus method.</remarks>
        public string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, string bizSegment)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.NOTFOUND;
                return string.Empty;
            }

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupDimAttrBestFit");

            ReturnCode = PricingReturnCodes.NOTFOUND;
            bool bMessage=false;
            // The attribute path steps on by ReturnCode rather than by a null result, since an
            // empty attribute value can still be a match.
            string strRet = LookupDimAttrSingle<float>(Code, Group, Width, Height, PricingReturnCodes.ROUNDUP_WIDTH_PRIORITY, bizSegment, false, ref ReturnCode,false,ref bMessage);

            if (ReturnCode == PricingReturnCodes.NOTFOUND)
                strRet = LookupDimAttrSingle<float>(Code, Group, Width, Height, PricingReturnCodes.ROUNDUP_HEIGHT_PRIORITY, bizSegment, false, ref ReturnCode,false,ref bMessage);

            if (ReturnCode == PricingReturnCodes.NOTFOUND)
            {
                if (m_bNewDimPricingTable)
                {
                    strRet = LookupDimAttrBestFitMatch<float>(Code, Group, Width, Height, Width + Height, bizSegment, ref ReturnCode);
                }
                else
                {
                    strRet = LookupDimAttrBestFitOldWay(Code, Group, Width, Height, ref ReturnCode);
                }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            // Null becomes an empty string, so only ReturnCode tells a miss from an empty value.
            return strRet == null ? string.Empty : strRet;
        }

        /// <summary>
        /// Gets the dimensional attribute of a product with given dimensions.
        /// </summary>
        /// <param name="Code">The attribute code to look for.</param>
        /// <param name="Group">The group of the attribute.</param>
        /// <param name="Width">The width of the product (the x dimension).</param>
        /// <param name="Height">The height of the product (the y dimension).</param>
        /// <returns>The string value of the attribute.</returns>
        /// <remarks>This method differs from the GetDimAttr by being an 
        /// exact replication of the DimAttributeLookup of the Paradigm Plus
        /// application in Visual Basic.  It is slightly different in its
        /// interpretation of what roundtypes mean, and is probably more
        /// correct then GetDimAttr, but to prevent breaking existing code
        /// GetDimAttr will remain the same as old but a new method will
        /// be built that adheres to the more correct Paradigm Plus method.</remarks>
        public string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttrBestFit(Code, Group, Width, Height, ref ReturnCode, string.Empty);
        }

        /// <summary>
        /// Gets the dimensional attribute of a product with given dimensions.
        /// </summary>
        /// <param name="Code">The attribute code to look for.</param>
        /// <param name="Group">The group of the attribute.</param>
        /// <param name="Width">The width of the product (the x dimension).</param>
        /// <param name="Height">The height of the product (the y dimension).</param>
        /// <returns>The string value of the attribute.</returns>
        /// <remarks>This method differs from the GetDimAttr by being an 
        /// exact replication of the DimAttributeLookup of the Paradigm Plus
        /// application in Visual Basic.  It is slightly different in its
        /// interpretation of what roundtypes mean, and is probably more
        /// correct then GetDimAttr, but to prevent breaking existing code
        /// GetDimAttr will remain the same as old but a new method will
        /// be built that adheres to the more correct Paradigm Plus method.</remarks>
        public string LookupDimAttrBestFit(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, string bizSegment)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupDimAttrBestFit");


            ReturnCode = PricingReturnCodes.NOTFOUND;
            bool bMessage=false;
            string strRet = LookupDimAttrSingle<string>(Code, Group, Width, Height, PricingReturnCodes.ROUNDUP_WIDTH_PRIORITY, bizSegment, false, ref ReturnCode,false,ref bMessage);

            if (ReturnCode == PricingReturnCodes.NOTFOUND)
                strRet = LookupDimAttrSingle<string>(Code, Group, Width, Height, PricingReturnCodes.ROUNDUP_HEIGHT_PRIORITY, bizSegment, false, ref ReturnCode,false,ref bMessage);

            if (ReturnCode == PricingReturnCodes.NOTFOUND)
            {
                if (m_bNewDimPricingTable)
                {
                    // The string overload has no NaN guard. The total uses double.Parse in the
                    // current culture.
                    strRet = LookupDimAttrBestFitMatch<string>(Code, Group, Width, Height, double.Parse(Width) + double.Parse(Height), bizSegment, ref ReturnCode);
                }
                else
                {
                    strRet = LookupDimAttrBestFitOldWay(Code, Group, Width, Height, ref ReturnCode);
                }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return strRet == null ? string.Empty : strRet;
        }

        /// <summary>
        /// Gets the dimensional attribute of a product with given dimensions.
        /// </summary>
        /// <param name="Code">The attribute code to look for.</param>
        /// <param name="Group">The group of the attribute.</param>
        /// <param name="Width">The width of the product (the x dimension).</param>
        /// <param name="Height">The height of the product (the y dimension).</param>
        /// <returns>The string value of the attribute.</returns>
        /// <remarks>This method differs from the GetDimAttr by being an 
        /// exact replication of the DimAttributeLookup of the Paradigm Plus
        /// application in Visual Basic.  It is slightly different in its
        /// interpretation of what roundtypes mean, and is probably more
        /// correct then GetDimAttr, but to prevent breaking existing code
        /// GetDimAttr will remain the same as old but a new method will
        /// be built that adheres to the more correct Paradigm Plus method.</remarks>
        public string LookupDimAttrBestFit(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttrBestFit(Code, Group, Width, Height, ref ReturnCode, string.Empty);
        }

        #endregion

        #endregion
        #region Data Access Support Methods

        #region Old Dim Pricing Support Methods

        private void LookupPricingDimBestFitOldWayData<T>(string PriceCode, string PriceGroup, T Width, T Height, PricingReturnCodes RoundType, bool ByHeight, out float PriceValue, out float WidthValue, out float HeightValue)
        {
            // float.MaxValue marks "no row", which makes this candidate lose the closest-fit
            // comparison in the caller.
            PriceValue = float.MaxValue;
            WidthValue = float.MaxValue;
            HeightValue = float.MaxValue;

            string strSQL = "select price, width, height ";
            strSQL += "from dimpricing ";
            strSQL += "where pricecode = ? and groupid = ? ";

            string strOp1;
            string strOp2;

            DataAccessStatic.GetRoundTypeOperators(RoundType, out strOp1, out strOp2);

            strSQL += "and width " + strOp1 + " ? and height " + strOp2 + " ? ";
            // The ordering decides which qualifying row is read first, so it sets the priority
            // dimension of this candidate.
            strSQL += "order by " + (ByHeight ? "height,width" : "width,height");

            using (DbCommand dbCmd = DBFactory.GetCommand(m_ProviderType, strSQL, pplusConn))
            {
                dbCmd.CommandType = CommandType.Text;

                // A blank or whitespace price code is bound as DBNull. PriceCode must not be null,
                // or Trim throws.
                if (PriceCode.Trim().Length == 0)
                {
                    dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", DBNull.Value));
                }
                else
                {
                    dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", PriceCode));
                }

                dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@GroupID", PriceGroup));
                dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height", Height));

                using (DbDataReader reader = dbCmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        // The price is read as a double and narrowed to float.
                        PriceValue = (float)reader.GetDouble(0);
                        WidthValue = Convert.ToSingle(reader.GetDouble(1));
                        HeightValue = Convert.ToSingle(reader.GetDouble(2));
                    }
                }
            }
        }

        /// <summary>
        /// Runs three round-type and ordering combinations and keeps the row that overshoots the
        /// request least in combined width plus height.
        /// </summary>
        private float? LookupPricingDimBestFitOldWay(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingDimBestFitOldWay");


            float? fReturn = null;
            float fPriceByWidth, fByWidth_Width, fByWidth_Height;
            float fPriceByHeight, fByHeight_Width, fByHeight_Height;
            float fSmallerPriceByHeight, fSmallerByHeight_Width, fSmallerByHeight_Height;

            // width priority, ordered by height then width
            LookupPricingDimBestFitOldWayData<float>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.BESTFIT_WIDTH_PRIORITY, true, out fPriceByWidth, out fByWidth_Width, out fByWidth_Height);

            // height priority, ordered by width then height
            LookupPricingDimBestFitOldWayData<float>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, false, out fPriceByHeight, out fByHeight_Width, out fByHeight_Height);

            // height priority, ordered by height then width
            LookupPricingDimBestFitOldWayData<float>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, true, out fSmallerPriceByHeight, out fSmallerByHeight_Width, out fSmallerByHeight_Height);

            // figure out which one is the absolute closest
            float fByHeightDiff = fByHeight_Width - Width + (fByHeight_Height - Height);
            // Each diff is the combined overshoot of the returned row in both dimensions. For
            // example, a 32 x 45 row against a 30 x 40 request gives 2 + 5 = 7, and the smallest
            // diff wins.
            float fSmallerHeightDiff = fSmallerByHeight_Width - Width + (fSmallerByHeight_Height - Height);
            float fLargerWidthDiff = fByWidth_Width - Width + (fByWidth_Height - Height);

            // use the closest
            float fClosestValue = float.MaxValue;
            // When all three queries miss, every diff is float.MaxValue - Width + (float.MaxValue
            // - Height). For a 30 x 40 request that overflows to +Infinity, which is never below
            // float.MaxValue. fClosestValue then stays float.MaxValue and no branch below matches,
            // so null is returned and ReturnCode keeps the value it came in with. A single missing
            // query only drops that one candidate.
            if (fByHeightDiff < fClosestValue)
            {
                fClosestValue = fByHeightDiff;
            }
            if (fSmallerHeightDiff < fClosestValue)
            {
                fClosestValue = fSmallerHeightDiff;
            }
            if (fLargerWidthDiff < fClosestValue)
            {
                fClosestValue = fLargerWidthDiff;
            }

            // figure out which one and use it
            if (fClosestValue == fByHeightDiff)
            {
                // This is checked first, so on equal diffs the height-priority rows win over the
                // width-priority row and BESTFIT_HEIGHT_PRIORITY is reported.
                fReturn = fPriceByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fSmallerHeightDiff)
            {
                fReturn = fSmallerPriceByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fLargerWidthDiff)
            {
                fReturn = fPriceByWidth;
                ReturnCode = PricingReturnCodes.BESTFIT_WIDTH_PRIORITY;
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return fReturn;
        }


        /// <summary>
        /// Same selection as the float overload. The strings are bound to SQL unchanged but parsed
        /// with float.Parse in the current culture for the diffs.
        /// </summary>
        private float? LookupPricingDimBestFitOldWay(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupPricingDimBestFitOldWay");

            float? fReturn = null;
            float fPriceByWidth, fByWidth_Width, fByWidth_Height;
            float fPriceByHeight, fByHeight_Width, fByHeight_Height;
            float fSmallerPriceByHeight, fSmallerByHeight_Width, fSmallerByHeight_Height;

            // width priority, ordered by height then width
            LookupPricingDimBestFitOldWayData<string>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.BESTFIT_WIDTH_PRIORITY, true, out fPriceByWidth, out fByWidth_Width, out fByWidth_Height);

            // height priority, ordered by width then height
            LookupPricingDimBestFitOldWayData<string>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, false, out fPriceByHeight, out fByHeight_Width, out fByHeight_Height);

            // height priority, ordered by height then width
            LookupPricingDimBestFitOldWayData<string>(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, true, out fSmallerPriceByHeight, out fSmallerByHeight_Width, out fSmallerByHeight_Height);

            // figure out which one is the absolute closest
            float fByHeightDiff = fByHeight_Width - float.Parse(Width) + (fByHeight_Height - float.Parse(Height));
            float fSmallerHeightDiff = fSmallerByHeight_Width - float.Parse(Width) + (fSmallerByHeight_Height - float.Parse(Height));
            float fLargerWidthDiff = fByWidth_Width - float.Parse(Width) + (fByWidth_Height - float.Parse(Height));

            // use the closest
            float fClosestValue = float.MaxValue;
            // As in the float overload, three misses overflow each diff to +Infinity, leaving
            // fClosestValue at float.MaxValue and the result null.
            if (fByHeightDiff < fClosestValue)
            {
                fClosestValue = fByHeightDiff;
            }
            if (fSmallerHeightDiff < fClosestValue)
            {
                fClosestValue = fSmallerHeightDiff;
            }
            if (fLargerWidthDiff < fClosestValue)
            {
                fClosestValue = fLargerWidthDiff;
            }

            // figure out which one and use it
            if (fClosestValue == fByHeightDiff)
            {
                // This is checked first, so ties favour the height-priority rows.
                fReturn = fPriceByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fSmallerHeightDiff)
            {
                fReturn = fSmallerPriceByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fLargerWidthDiff)
            {
                fReturn = fPriceByWidth;
                ReturnCode = PricingReturnCodes.BESTFIT_WIDTH_PRIORITY;
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return fReturn;
        }

        /// <summary>
        /// AttrValue defaults to empty, not null. Width and height default to float.MaxValue so
        /// that a miss loses the comparison.
        /// </summary>
        private void LookupDimAttrBestFitOldWayData<T>(string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, bool ByHeight, out string AttrValue, out float WidthValue, out float HeightValue)
        {
            AttrValue = string.Empty;
            WidthValue = float.MaxValue;
            HeightValue = float.MaxValue;


            string strSQL = "SELECT AttrValue, width, height FROM dimattrpricing ";
            // The code is embedded in the SQL text and the group is the first '?', so GroupID must
            // be added before Width and Height.
            strSQL += "WHERE code = '" + SafeString(Code) + "' AND groupid = ? ";

            string strOp1;
            string strOp2;

            DataAccessStatic.GetRoundTypeOperators(RoundType, out strOp1, out strOp2);

            strSQL += "AND width " + strOp1 + " ? AND height " + strOp2 + " ? ";
            strSQL += "ORDER BY " + (ByHeight ? "height,width" : "Width,Height");

            using (DbCommand dbCmd = DBFactory.GetCommand(m_ProviderType, strSQL, pplusConn))
            {
                dbCmd.CommandType = CommandType.Text;

                dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@GroupID", Group));
                dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                dbCmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height", Height));

                using (DbDataReader reader = dbCmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        AttrValue = reader.GetString(0);
                        WidthValue = Convert.ToSingle(reader.GetDouble(1));
                        HeightValue = Convert.ToSingle(reader.GetDouble(2));
                    }
                }
            }
        }

        private string LookupDimAttrBestFitOldWay(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupDimAttrBestFitOldWay");

            string strRet = null;
            string strByWidth, strByHeight, strSmallerByHeight;
            float fByWidth_Width, fByWidth_Height;
            float fByHeight_Width, fByHeight_Height;
            float fSmallerByHeight_Width, fSmallerByHeight_Height;

            // width priority, ordered by height then width
            LookupDimAttrBestFitOldWayData<float>(Code, Group, Width, Height, PricingReturnCodes.BESTFIT_WIDTH_PRIORITY, true, out strByWidth, out fByWidth_Width, out fByWidth_Height);

            // height priority, ordered by width then height
            LookupDimAttrBestFitOldWayData<float>(Code, Group, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, false, out strByHeight, out fByHeight_Width, out fByHeight_Height);

            // height priority, ordered by height then width
            LookupDimAttrBestFitOldWayData<float>(Code, Group, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, true, out strSmallerByHeight, out fSmallerByHeight_Width, out fSmallerByHeight_Height);

            // figure out which one is the absolute closest
            float fByHeightDiff = fByHeight_Width - Width + (fByHeight_Height - Height);
            float fSmallerHeightDiff = fSmallerByHeight_Width - Width + (fSmallerByHeight_Height - Height);
            float fLargerWidthDiff = fByWidth_Width - Width + (fByWidth_Height - Height);

            // use the closest
            float fClosestValue = float.MaxValue;
            // As in the pricing version, three misses leave fClosestValue at float.MaxValue, no
            // branch matches, and null is returned.
            if (fByHeightDiff < fClosestValue)
            {
                fClosestValue = fByHeightDiff;
            }
            if (fSmallerHeightDiff < fClosestValue)
            {
                fClosestValue = fSmallerHeightDiff;
            }
            if (fLargerWidthDiff < fClosestValue)
            {
                fClosestValue = fLargerWidthDiff;
            }

            // figure out which one and use it
            if (fClosestValue == fByHeightDiff)
            {
                // Checked first, so ties favour the height-priority rows.
                strRet = strByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fSmallerHeightDiff)
            {
                strRet = strSmallerByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fLargerWidthDiff)
            {
                strRet = strByWidth;
                ReturnCode = PricingReturnCodes.BESTFIT_WIDTH_PRIORITY;
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return strRet;
        }

        private string LookupDimAttrBestFitOldWay(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LookupDimAttrBestFitOldWay");

            string strRet = null;
            string strByWidth, strByHeight, strSmallerByHeight;
            float fByWidth_Width, fByWidth_Height;
            float fByHeight_Width, fByHeight_Height;
            float fSmallerByHeight_Width, fSmallerByHeight_Height;

            // width priority, ordered by height then width
            LookupDimAttrBestFitOldWayData<string>(Code, Group, Width, Height, PricingReturnCodes.BESTFIT_WIDTH_PRIORITY, true, out strByWidth, out fByWidth_Width, out fByWidth_Height);

            // height priority, ordered by width then height
            LookupDimAttrBestFitOldWayData<string>(Code, Group, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, false, out strByHeight, out fByHeight_Width, out fByHeight_Height);

            // height priority, ordered by height then width
            LookupDimAttrBestFitOldWayData<string>(Code, Group, Width, Height, PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY, true, out strSmallerByHeight, out fSmallerByHeight_Width, out fSmallerByHeight_Height);

            // figure out which one is the absolute closest
            float fByHeightDiff = fByHeight_Width - float.Parse(Width) + (fByHeight_Height - float.Parse(Height));
            float fSmallerHeightDiff = fSmallerByHeight_Width - float.Parse(Width) + (fSmallerByHeight_Height - float.Parse(Height));
            float fLargerWidthDiff = fByWidth_Width - float.Parse(Width) + (fByWidth_Height - float.Parse(Height));

            // use the closest
            float fClosestValue = float.MaxValue;
            // As in the float overload, three misses leave fClosestValue at float.MaxValue and the
            // result null.
            if (fByHeightDiff < fClosestValue)
            {
                fClosestValue = fByHeightDiff;
            }
            if (fSmallerHeightDiff < fClosestValue)
            {
                fClosestValue = fSmallerHeightDiff;
            }
            if (fLargerWidthDiff < fClosestValue)
            {
                fClosestValue = fLargerWidthDiff;
            }

            // figure out which one and use it
            if (fClosestValue == fByHeightDiff)
            {
                // Checked first, so ties favour the height-priority rows.
                strRet = strByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fSmallerHeightDiff)
            {
                strRet = strSmallerByHeight;
                ReturnCode = PricingReturnCodes.BESTFIT_HEIGHT_PRIORITY;
            }
            else if (fClosestValue == fLargerWidthDiff)
            {
                strRet = strByWidth;
                ReturnCode = PricingReturnCodes.BESTFIT_WIDTH_PRIORITY;
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return strRet;
        }

        #endregion

        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment)
        {
            bool bMessage=false;
            // ReturnCode is passed as out, so its incoming value is ignored and always
            // overwritten. The string overloads have no NaN guard.
            return LookupDimAttrShared<string>(Code, Group, Width, Height, out ReturnCode, roundFirst, bizSegment, false,ref bMessage);
        }

        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool IsMessageNeedToTranslate)
        {
            bool bMessage=false;
            return LookupDimAttrShared<string>(Code, Group, Width, Height, out ReturnCode, roundFirst, bizSegment, false,ref bMessage, IsMessageNeedToTranslate);
        }


        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, string.Empty);
        }

        public string LookupDimAttr(string Code, string Group, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            // Defaults to width-first rounding and an empty business segment.
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, RoundFirst.WIDTH);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, bizSegment, false);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, string bizSegment, bool IsMessageNeedToTranslate)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.NOTFOUND;
                return string.Empty;
            }
            bool bMessage=false;
            return LookupDimAttrShared<float>(Code, Group, Width, Height, out ReturnCode, roundFirst, bizSegment, false,ref bMessage, IsMessageNeedToTranslate);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, roundFirst, string.Empty);
        }

        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupDimAttr(Code, Group, Width, Height, ref ReturnCode, RoundFirst.WIDTH);
        }


        /// <summary>
        /// Gets the attribute of a product with given dimensions.
        /// </summary>
        /// <param name="TableName">The attribute code to look for.</param>
        /// <param name="GroupID">The group of the attribute.</param>
        /// <param name="Width">The width of the product (the x dimension).</param>
        /// <param name="Height">The height of the product (the y dimension).</param>
        /// <returns>The attribute's value.</returns>
        public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupLimitationDimAttr(TableName, GroupID, Width, Height, ReturnCode, roundFirst,false);
        }

        /// <summary>
        /// Gets the attribute message of a product with given dimensions.
        /// </summary>
        /// <param name="TableName">The attribute code to look for.</param>
        /// <param name="GroupID">The group of the attribute.</param>
        /// <param name="Width">The width of the product (the x dimension).</param>
        /// <param name="Height">The height of the product (the y dimension).</param>
        /// <param name="IsMessageNeedToTranslate">The IsMessageNeedToTranslate message flag.</param>
        /// <returns>The attribute's value.</returns>
        public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, PricingReturnCodes ReturnCode, RoundFirst roundFirst, bool IsMessageNeedToTranslate)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                return string.Empty;
            }
            bool bMessage=false;
            string strRet = string.Empty;
            string strMessage = string.Empty;
            System.Text.StringBuilder strMessageString = new System.Text.StringBuilder();
            PricingReturnCodes RetCode=ReturnCode;
            // ReturnCode is passed by value here, so the caller never sees the code the shared
            // lookup writes into RetCode. The business segment is always empty on this path.
            strMessage = LookupDimAttrShared<float>(TableName, GroupID, Width, Height, out RetCode, roundFirst,string.Empty, true,ref bMessage);
            if (strMessage.Length > 0)
            {
                char[] s1 = new char[strMessage.Length];
                
                s1 = strMessage.ToCharArray();
                bool bMessageString = false;
                
                // Drops the brackets and the tag names inside them but keeps the text between
                // tags. "Max width [W]120[W] exceeded" becomes "Max width 120 exceeded". Brackets
                // do not nest: any ']' ends skipping.
                foreach (char s in s1)
                {
                    if (s == '[')
                    {
                        bMessageString = true;
                    }
                    else if (s == ']')
                    {
                        bMessageString = false;
                    }
                    else if (bMessageString == false)
                    {
                        strMessageString.Append(s);
                    }
                }

                // Text is returned only when the shared lookup set bMessage. Otherwise the method
                // returns the empty strRet, even if a value was found.
                if (bMessage)
                {
                    if (strMessageString.ToString() != string.Empty & IsMessageNeedToTranslate == true)
                    {
                        if (strMessage.IndexOf("No valid") > -1)
                        {
                            // "No valid" messages are translated whole under the negated group id:
                            // GroupID "12" is looked up as "-12". int.Parse throws if GroupID is
                            // not an integer.
                            int iGroup = -int.Parse(GroupID);
                            return DataAccessStatic.Translate(strMessage, TranslationTables.Error, iGroup.ToString(), "AttrValue", m_bEnableTranslator, m_oTranslator);
                        }
                        else
                        {
                            string strTranslation = DataAccessStatic.Translate(strMessageString.ToString(), TranslationTables.Error, GroupID, "AttrValue", m_bEnableTranslator, m_oTranslator);
                            // An unchanged result means no translation applied, so control falls
                            // through to the stripped untranslated text.
                            if (strTranslation != strMessageString.ToString())
                            {
                                // Captures each tag name between brackets. For "Max width
                                // [W]120[W]" it yields "W" twice, and the strMatch comparison
                                // skips the consecutive repeat formed by the closing tag.
                                MatchCollection Matches = System.Text.RegularExpressions.Regex.Matches(strMessage, @"(?<=\[)[^]]*(?=\])");
                                string strMatch = string.Empty;
                                foreach (System.Text.RegularExpressions.Match m in Matches)
                                {
                                    if (strMatch != m.Value)
                                    {
                                        strMatch = m.Value;
                                        string fieldName = "[" + m.Value + "]";
                                        // The value must sit between two identical tags and be
                                        // written in the invariant culture. IB1 points just past
                                        // the first tag and IE1 at the next one, so "[W]120[W]"
                                        // gives "120". A tag that appears only once makes IE1 -1,
                                        // and Substring throws.
                                        int IB1 = strMessage.IndexOf(fieldName, 0) + fieldName.Length;
                                        int IE1 = strMessage.IndexOf(fieldName, IB1);
                                        float TempVal = float.Parse(strMessage.Substring(IB1, IE1 - IB1), System.Globalization.CultureInfo.InvariantCulture);
                                        // The number is parsed with the invariant culture but
                                        // written back in the current culture, and it replaces
                                        // every "[W]" placeholder in the translated text.
                                        strTranslation = strTranslation.Replace(fieldName, TempVal.ToString());
                                    }
                                }
                                return strTranslation;
                            }
                        }
                    }
                    
                    return strMessageString.ToString();
                }
            }
            return strRet;
        }

        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
        {
            return LookupPricingDimShared<string>(PriceCode, PriceGroup, Width, Height, out ReturnCode, roundFirst, priceBook, bizSegment);
        }

        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, priceBook, string.Empty);
        }

        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, 0);
        }

        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.WIDTH, priceBook, bizSegment);
        }

        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.WIDTH, priceBook);
        }

        /// <summary>
        /// Gets the pricing result.
        /// </summary>
        /// <param name="PriceCode">The pricing code.</param>
        /// <param name="PriceGroup">The pricing group.</param>
        /// <param name="Width">The items width.</param>
        /// <param name="Height">The items height</param>
        /// <returns>The pricing result.</returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.WIDTH, 0);
        }


        /// <summary>
        /// Gets the pricing result.
        /// </summary>
        /// <param name="PriceCode">The pricing code.</param>
        /// <param name="PriceGroup">The pricing group.</param>
        /// <param name="Width">The items width.</param>
        /// <param name="Height">The items height</param>
        /// <returns>The pricing result.</returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.NOTFOUND;
                return 999999;
            }
            // The float size is turned into a round-trip "R" string in the current culture, so no
            // digits are lost before the string path runs.
            return LookupPricingDimShared<string>(PriceCode, PriceGroup, Width.ToString("R"), Height.ToString("R"), out ReturnCode, roundFirst, priceBook, bizSegment);
        }

        /// <summary>
        /// Gets the pricing result.
        /// </summary>
        /// <param name="PriceCode">The pricing code.</param>
        /// <param name="PriceGroup">The pricing group.</param>
        /// <param name="Width">The items width.</param>
        /// <param name="Height">The items height</param>
        /// <returns>The pricing result.</returns>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook)
        {
            return LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, priceBook, string.Empty);
        }

        #endregion
    }
}
