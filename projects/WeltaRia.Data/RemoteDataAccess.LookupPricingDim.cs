namespace WeltaRia.Data
{
  using TormeVex;
  using ZALDETIA.Data;
  using WeltaRia.Data.Cache;
  using WeltaRia.Exceptions;
  using FENMERO.ParadigmSqlRetry;
  using RaptorDB;
  using System;
  using System.Collections;
  using System.Collections.Concurrent;
  using System.Collections.Generic;
  using System.Data;
  using System.Data.SqlClient;
  using System.Globalization;
  using System.Linq;
  using static System.String;

  /// <summary>
  /// Provides access to Paradigm's data repository.
  /// </summary>
  public partial class RemoteDataAccess : IInternalDataAccess, IAppDataAccess, IDataAccess, ICloneable, IDisposable
  {
    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="roundFirst">Controls which direction to first adjust the width.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
      ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
    {
      // Every dimensional lookup is done under the shared instance lock, so calls on one instance
      // run one at a time.
      lock (m_sLocker)
      {
        // Stays null until one rounding pass finds a row, so HasValue tells a hit from a miss.
        Nullable<float> fPrice = null;
        // Starts as NotFound and is only changed by a pass that finds a row, so a full miss
        // reports NotFound.
        ReturnCode = PricingReturnCodes.NotFound;

        bool bIncludeHeight;
        PricingReturnCodes[] RoundTypes;

        // Turns roundFirst into the ordered list of rounding passes to try, and says whether
        // height takes part in the sort order.
        DataAccessStatic.DetermineRoundingOrderOfPrecedence(roundFirst, out RoundTypes, out bIncludeHeight);

        // One connection is opened and reused for every rounding pass, not one per pass.
        using (SqlConnection pplusConn = this.GetSQLConnection())
        {
          // The order of RoundTypes is the order of precedence. The first pass that returns a
          // price wins and later passes are not run.
          foreach (PricingReturnCodes RoundType in RoundTypes)
          {
            // The single lookup sets ReturnCode to the rounding type that matched, so the caller
            // learns how width and height were adjusted.
            fPrice = this.LookupPricingDimSingle(pplusConn, PriceCode, PriceGroup, Width,
              Height, RoundType, priceBook, bizSegment, bIncludeHeight, ref ReturnCode);
            if (fPrice.HasValue)
              break;
          }
        }

        // 999999f is the "no price" value used throughout this class. Callers must treat it as not
        // found rather than as a real price.
        return fPrice.HasValue ? fPrice.Value : 999999f;
      }
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="roundFirst">Controls which direction to first adjust the width.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
      ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook)
    {
      // An empty BizSegment means BizSegment is ignored in pricing.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, priceBook, string.Empty);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="roundFirst">Controls which direction to first adjust the width.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
      ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
    {
      // Price book 0 is the default book.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, 0);
    }
    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
      ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
    {
      // Without a roundFirst argument, width is adjusted first.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook, bizSegment);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
      ref PricingReturnCodes ReturnCode, int priceBook)
    {
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, string Width, string Height,
      ref PricingReturnCodes ReturnCode)
    {
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, 0);
    }

    #region LookupPricingDim Float overloads

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="roundFirst">Controls which direction to first adjust the width.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
      ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook, string bizSegment)
    {
      // NaN or infinite sizes cannot match any size step, so they return the "no price" value
      // without touching the database.
      if (Single.IsNaN(Width) || Single.IsNaN(Height) ||
        Single.IsInfinity(Width) || Single.IsInfinity(Height))
      {
        // Reported the same way as a database miss.
        ReturnCode = PricingReturnCodes.NotFound;
        return 999999f;
      }

      // The "R" round-trip format keeps enough digits for the string to parse back to the same
      // float, so no precision is lost before the string overload runs.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width.ToString("R"), Height.ToString("R"), ref ReturnCode, roundFirst, priceBook, bizSegment);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="roundFirst">Controls which direction to first adjust the width.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
      ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook)
    {
      // An empty BizSegment means BizSegment is ignored in pricing.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, priceBook, string.Empty);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="roundFirst">Controls which direction to first adjust the width.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
      ref PricingReturnCodes ReturnCode, RoundFirst roundFirst)
    {
      // Price book 0 is the default book.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, roundFirst, 0);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
      ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
    {
      // Without a roundFirst argument, width is adjusted first.
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook, bizSegment);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
      ref PricingReturnCodes ReturnCode, int priceBook)
    {
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, priceBook);
    }

    /// <summary>
    /// Lookups the Pricing associated with the specified dimensional information and
    /// pricing attributes.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="ReturnCode">PricingReturnCodes that indicates how Width and 
    /// Height lookups were performed.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height,
      ref PricingReturnCodes ReturnCode)
    {
      return this.LookupPricingDim(PriceCode, PriceGroup, Width, Height, ref ReturnCode, RoundFirst.Width, 0);
    }

    #endregion LookupPricingDim Float overloads

    /// <summary>
    /// Overload for callers that do not need the matched row ID. The ID is written to a local and
    /// dropped.
    /// </summary>
    private string LookupDimAttrSingle<T>(SqlConnection pplusConn, string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, string bizSegment, bool ByHeight,
      ref PricingReturnCodes ReturnCode, bool CheckForLimitation, ref bool IsLimitation)
    {
      // Stays Guid.Empty when no row matches.
      Guid ID = Guid.Empty;
      return this.LookupDimAttrSingle<T>(pplusConn, Code, Group, Width, Height, RoundType, bizSegment, ByHeight,
      ref ReturnCode, CheckForLimitation, ref IsLimitation, ref ID);
    }

    /// <summary>
    /// Finds the attribute value of the nearest DimAttrPricing size step for one rounding type. It
    /// returns null when nothing matches, and then ReturnCode and ID are left as they were.
    /// </summary>
    private string LookupDimAttrSingle<T>(SqlConnection pplusConn, string Code, string Group, T Width, T Height, PricingReturnCodes RoundType, string bizSegment, bool ByHeight,
      ref PricingReturnCodes ReturnCode, bool CheckForLimitation, ref bool IsLimitation, ref Guid ID)
    {
      string Limit = null;
      // The key holds every input that changes the query, so two calls that differ in any of them
      // never share a cached entry.
      string key = Code + " | " + Group + " | " + Width.ToString() + " | " + Height.ToString() + " | " + RoundType.ToString() + " | " + bizSegment + " | " + ByHeight.ToString();
      // Limitation checks always go to the database, because fldDesc, and so IsLimitation, is not
      // stored in the cache.
      if (!CheckForLimitation && m_oDimAttrSingleCache.ContainsKey(key))
      {
        Limit = m_oDimAttrSingleCache[key];
        if (m_oDimAttrSingleIDCache.ContainsKey(key))
          ID = m_oDimAttrSingleIDCache[key];
        // A cached null is a remembered miss. ReturnCode is only moved off its current value for a
        // remembered hit.
        if (Limit != null)
          ReturnCode = RoundType;
      }
      else
      {
        // The query is built step by step. The WHERE, date and sort parts depend on the schema
        // version.
        SqlCommand pplusCommand = new SqlCommand();

        string Query;
        // fldDesc is only selected when the limitation flag is needed.
        if (CheckForLimitation)
          Query = "SELECT TOP 1 AttrValue, fldDesc, DimAttrPricing.ID FROM DimAttrPricing WITH (NOLOCK) ";
        else
          Query = "SELECT TOP 1 AttrValue, DimAttrPricing.ID FROM DimAttrPricing WITH (NOLOCK) ";
        // The productgroups join exists only from this schema version on. The pg date filters
        // added below depend on it.
        if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.TwentySeventh)
          Query += "LEFT OUTER JOIN productgroups pg WITH (NOLOCK) ON pg.id = ProdGroupID ";
        Query += "WHERE code = @Code AND groupid = @Group ";
        // A null Group is sent as DBNull, so "groupid = @Group" matches no rows.
        pplusCommand.Parameters.AddWithValue("@Group", (object)Group ?? DBNull.Value);
        // From this schema version on, code is compared as Unicode. Older schemas keep VarChar.
        if (m_eCurrentSchemaVersion >= DBSchemaVersions.OneHundredSecond)
        {
          pplusCommand.Parameters.Add("@Code", SqlDbType.NVarChar).Value = Code;
        }
        else
        {
          pplusCommand.Parameters.Add("@Code", SqlDbType.VarChar).Value = Code;
        }
        string width_op, height_op;
        // The operators decide which side of the requested size a step may lie on for this
        // rounding type.
        DataAccessStatic.GetRoundTypeOperators(RoundType, out width_op, out height_op);
        // Float sizes are formatted with the invariant culture so the decimal separator is always
        // '.', whatever the thread culture is. Other types use their own ToString.
        var UseFloat = Width is float;
        var Width_String = UseFloat ? Convert.ToSingle((object)Width).ToString(System.Globalization.CultureInfo.InvariantCulture) : Width.ToString();
        var Height_String = UseFloat ? Convert.ToSingle((object)Height).ToString(System.Globalization.CultureInfo.InvariantCulture) : Height.ToString();

        // The sizes are bound as parameters. Only the operators chosen from RoundType are put into
        // the SQL text.
        Query += "AND width " + width_op + " @Width " + "AND height " + height_op + " @Height ";
        pplusCommand.Parameters.AddWithValue("@Width", Width_String);
        pplusCommand.Parameters.AddWithValue("@Height", Height_String);
        // Sorting on the leading dimension first makes TOP 1 pick the step nearest in that
        // dimension.
        string SortOrder = ByHeight ? "Height,Width" : "Width,Height";
        if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.TwentySeventh)
        {
          // Rows for the given BizSegment and rows with a blank or null BizSegment both qualify.
          // An empty bizSegment therefore matches only the blank rows.
          Query += " and (BizSegment = @BizSegment or BizSegment = '' or BizSegment is null)";
          pplusCommand.Parameters.AddWithValue("@BizSegment", bizSegment ?? string.Empty);

          // A row applies only if it is already effective and its product group is within its
          // quote window on the effective date. Null dates count as open-ended.
          Query += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) and (pg.StartQuoteDate <= @EffectiveDate or pg.StartQuoteDate is null) and (pg.StopQuoteDate >= @EffectiveDate or pg.StopQuoteDate is null) ";
          // When several rows match the same size, the latest quote start and effective date are
          // taken first.
          SortOrder += ",pg.StartQuoteDate DESC,EffectiveDate DESC";
          pplusCommand.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
        }
        else if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.Second)
        {
          // Older schemas have only EffectiveDate and no product group quote window.
          Query += " and (EffectiveDate <= @EffectiveDate or EffectiveDate is null) ";
          SortOrder += ",EffectiveDate DESC";
          pplusCommand.Parameters.Add(new SqlParameter("@EffectiveDate", EffectiveOrCurrentDate));
        }
        // With TOP 1, this ORDER BY decides which single row is returned.
        Query += "ORDER BY " + SortOrder;
        pplusCommand.CommandText = Query;
        pplusCommand.Connection = pplusConn;
        pplusCommand.CommandType = CommandType.Text;
        using (SqlDataReader pplusReader = pplusCommand.ExecuteReader())
        {
          // Only the first row is read. It is the best match under the sort order.
          if (pplusReader.Read())
          {
            ReturnCode = RoundType;
            Limit = pplusReader.GetString(0);
            if (CheckForLimitation)
            {
              // The row is a limitation only when fldDesc is exactly "Limitation", including case.
              IsLimitation = pplusReader["fldDesc"].ToString() == "Limitation";
            }
            // The ID column is read as a Guid. The cast fails if the column holds anything else.
            ID = (Guid)pplusReader["ID"];
          }
        }
        // Misses are cached as well as hits, so a repeated miss does not query again. The key was
        // absent when this branch was entered, so Add does not hit a duplicate.
        if (!CheckForLimitation)
        {
          m_oDimAttrSingleCache.Add(key, Limit);
          m_oDimAttrSingleIDCache.Add(key, ID);
        }
      }
      // Null means no size step matched for this rounding type.
      return Limit;

    }

    /// <summary>
    /// Does a lookup based on a key to the 'prices' table.  In this version of Paradigm
    /// the key is just the PriceCode and the ProductGroup.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <returns>Price.</returns>
    public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook, string bizSegment)
    {
      // Flat (non-dimensional) prices use the same instance lock and a fresh connection.
      lock (m_sLocker)
      {
        using (SqlConnection pplusConn = this.GetSQLConnection())
        {
          return DataAccessStatic.LookupPricingNonDim(pplusConn, true, null, m_eCurrentSchemaVersion, PriceCode, PriceGroup, priceBook, bizSegment,
            this.EffectiveOrCurrentDate);
        }
      }
    }

    /// <summary>
    /// Does a lookup based on a key to the 'prices' table.  In this version of Paradigm
    /// the key is just the PriceCode and the ProductGroup.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <returns>Price.</returns>
    public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook)
    {
      // An empty BizSegment means BizSegment is ignored in pricing.
      return this.LookupPricingNonDim(PriceCode, PriceGroup, priceBook, string.Empty);
    }

    /// <summary>
    /// Does a lookup based on a key to the 'prices' table.  In this version of Paradigm
    /// the key is just the PriceCode and the ProductGroup.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <returns>Price.</returns>
    public float LookupPricingNonDim(string PriceCode, string PriceGroup)
    {
      // Price book 0 is the default book.
      return this.LookupPricingNonDim(PriceCode, PriceGroup, 0);
    }

    /// <summary>
    /// Does a lookup of a dimensional price based on the RoundFirst.MaxWThenMaxH.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="edgeInterpolation">Enum that specifies how edge's are calculated.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDimInterpolation(string PriceCode, int PriceGroup, float Width, float Height, int priceBook, EdgeInterpolation edgeInterpolation)
    {
      // An empty BizSegment means BizSegment is ignored in pricing.
      return this.LookupPricingDimInterpolation(PriceCode, PriceGroup, Width, Height, priceBook, string.Empty, edgeInterpolation);
    }

    /// <summary>
    /// Does a lookup of a dimensional price based on the RoundFirst.MaxWThenMaxH.
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Width">Width of item.</param>
    /// <param name="Height">Height of item.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <param name="edgeInterpolation">Enum that specifies how edge's are calculated.</param>
    /// <returns>Price.</returns>
    public float LookupPricingDimInterpolation(string PriceCode, int PriceGroup, float Width, float Height, int priceBook, string bizSegment, EdgeInterpolation edgeInterpolation)
    {
      //Can happen if nested BPC calls weren't done to indicate input-output parameter values.
      if (Single.IsNaN(Width) || Single.IsNaN(Height) || Single.IsInfinity(Width) || Single.IsInfinity(Height))
        return 999999f;

      // Any path that cannot produce a price returns this "no price" value.
      float price = 999999f;

      // Set when no step lies at or above the requested size, meaning the item is larger than the
      // table.
      bool bSquareOutOfRange = false;
      // Set when no step lies at or below the requested size, meaning the item is smaller than the
      // smallest step.
      bool bSquareInRange = false;

      // All four corner prices start as "no price" until the matching procedure returns a row.
      float PriceMaxWMaxH = 999999f;
      float PriceMaxWMinH = 999999f;
      float PriceMinWMaxH = 999999f;
      float PriceMinWMinH = 999999f;

      // The bounds start at the opposite extremes, so the first real value always wins the
      // Math.Max or Math.Min below. A MaxValue still left in MinW or MinH later means no lower
      // corner was found.
      float MaxW = float.MinValue;
      float MinW = float.MaxValue;
      float MaxH = float.MinValue;
      float MinH = float.MaxValue;

      using (SqlConnection pplusConn = this.GetSQLConnection())
      {
        using (SqlCommand pplusCommand = new SqlCommand())
        {
          pplusCommand.Connection = pplusConn;
          // The four procedures share the same parameters. Only CommandText changes between them.
          pplusCommand.CommandText = "DimPriceInterpolateMaxWMaxH";  //Sproc Name
          pplusCommand.CommandType = CommandType.StoredProcedure;
          // A blank or whitespace price code is sent as null.
          pplusCommand.Parameters.AddWithValue("@PriceCode", PriceCode.Trim().Length == 0 ? null : SafeString(PriceCode));
          pplusCommand.Parameters.AddWithValue("@PriceGroup", PriceGroup);
          pplusCommand.Parameters.AddWithValue("@Width", Width);
          pplusCommand.Parameters.AddWithValue("@Height", Height);
          pplusCommand.Parameters.AddWithValue("@PriceBook", priceBook);
          pplusCommand.Parameters.AddWithValue("@BizSegment", bizSegment);
          // Dated price rows are filtered by the effective date, or by the current date when none
          // is set.
          pplusCommand.Parameters.AddWithValue("@CurrentDate", this.EffectiveOrCurrentDate); //for DS 306 upgrade

          using (SqlDataReader pplusReader = pplusCommand.ExecuteReader())
          {
            if (pplusReader.Read())
            {
              PriceMaxWMaxH = Convert.ToSingle(pplusReader["Price"]);
              MaxW = Convert.ToSingle(pplusReader["Width"]);
              MaxH = Convert.ToSingle(pplusReader["Height"]);
            }
            else
            {
              // Without an upper corner there is nothing to interpolate toward, so the size is
              // treated as out of range.
              bSquareOutOfRange = true; //Could not find 'exact' match so assume out of range
            }
          }

          pplusCommand.CommandText = "DimPriceInterpolateMaxWMinH"; //Sproc Name
          using (SqlDataReader pplusReader = pplusCommand.ExecuteReader())
          {
            if (pplusReader.Read())
            {
              PriceMaxWMinH = Convert.ToSingle(pplusReader["Price"]);
              // Widens the bounds only outward, so a corner row cannot pull MaxW below the first
              // corner.
              MaxW = (Math.Max(Convert.ToSingle(pplusReader["Width"]), MaxW));
              MinH = (Math.Min(Convert.ToSingle(pplusReader["Height"]), MinH));
            }
          }

          pplusCommand.CommandText = "DimPriceInterpolateMinWMaxH";  //Sproc Name
          using (SqlDataReader pplusReader = pplusCommand.ExecuteReader())
          {
            if (pplusReader.Read())
            {
              PriceMinWMaxH = Convert.ToSingle(pplusReader["Price"]);
              // Same outward-only rule, for the lower width and upper height.
              MinW = (Math.Min(Convert.ToSingle(pplusReader["Width"]), MinW));
              MaxH = (Math.Max(Convert.ToSingle(pplusReader["Height"]), MaxH));
            }
          }

          pplusCommand.CommandText = "DimPriceInterpolateMinWMinH";  //Sproc Name
          using (SqlDataReader pplusReader = pplusCommand.ExecuteReader())
          {
            if (pplusReader.Read())
            {
              PriceMinWMinH = Convert.ToSingle(pplusReader["Price"]);
              MinW = (Math.Min(Convert.ToSingle(pplusReader["Width"]), MinW));
              MinH = (Math.Min(Convert.ToSingle(pplusReader["Height"]), MinH));

            }
            else
            {
              // No lower corner means the size is below the smallest step. It is still inside the
              // table from above.
              bSquareInRange = true; //Could not find 'exact' match so assume in range 
            }
          }
        }
      }

      // The edge setting decides what to do when the size falls outside the table.
      switch (edgeInterpolation)
      {
        // MinMax: above the table there is no price. Below the smallest step, a missing lower edge
        // is pinned to size 0 and price 0, so the price rises from zero.
        case EdgeInterpolation.MinMax:
          if (bSquareOutOfRange)
            return 999999f;

          if (bSquareInRange)
          {
            // Only a missing lower width is pinned, along with both corner prices that use it.
            if (MinW == float.MaxValue)
            {
              MinW = 0;
              PriceMinWMinH = 0;
              PriceMinWMaxH = 0;
            }
            // Only a missing lower height is pinned, along with both corner prices that use it.
            if (MinH == float.MaxValue)
            {
              MinH = 0;
              PriceMinWMinH = 0;
              PriceMaxWMinH = 0;
            }
          }
          break;
        // MinMin: only sizes inside the table on both sides get a price.
        case EdgeInterpolation.MinMin:
          if (bSquareInRange || bSquareOutOfRange)
            return 999999f;
          break;
        // Max: below the smallest step, the missing lower edge copies the upper edge, so the price
        // is flat at the upper step's price.
        case EdgeInterpolation.Max:
          if (bSquareOutOfRange)
            return 999999f;

          if (bSquareInRange)
          {
            if (MinW == float.MaxValue)
            {
              // The width span collapses to zero, so the width-only or no-interpolation branch is
              // used below.
              MinW = MaxW;
              PriceMinWMinH = PriceMaxWMinH;
              PriceMinWMaxH = PriceMaxWMaxH;
            }
            if (MinH == float.MaxValue)
            {
              // The height span collapses the same way.
              MinH = MaxH;
              PriceMinWMinH = PriceMinWMaxH;
              PriceMaxWMinH = PriceMaxWMaxH;
            }
          }
          break;
      }

      // Checking for collapsed spans first keeps CalcInterpolatedPrice from dividing by zero when
      // a lower bound equals an upper bound.
      if (MaxW == MinW && MaxH == MinH)
      {
        // An exact step hit in both directions uses the upper corner price directly.
        price = PriceMaxWMaxH;
      }
      else if (MaxW == MinW)
      {
        // Only height varies, so the price is interpolated along the min-width column.
        price = CalcInterpolatedPrice(Height, MinH, MaxH, PriceMinWMinH, PriceMinWMaxH);
      }
      else if (MaxH == MinH)
      {
        // Only width varies, so the price is interpolated along the min-height row.
        price = CalcInterpolatedPrice(Width, MinW, MaxW, PriceMinWMinH, PriceMaxWMinH);
      }
      else
      {
        // Bilinear step one: interpolate across width along the lower height edge.
        float PriceWithMaxWidthToPriceAtMaxHeight = CalcInterpolatedPrice(Width, MinW, MaxW, PriceMinWMinH, PriceMaxWMinH);
        // Bilinear step two: interpolate across width along the upper height edge.
        float PriceWithMinWidthToPriceAtMaxHeight = CalcInterpolatedPrice(Width, MinW, MaxW, PriceMinWMaxH, PriceMaxWMaxH);

        // Bilinear step three: interpolate between the two edge results across height.
        price = CalcInterpolatedPrice(Height, MinH, MaxH, PriceWithMaxWidthToPriceAtMaxHeight, PriceWithMinWidthToPriceAtMaxHeight);
      }

      return price;
    }

    /// <summary>
    /// Straight-line price between two size steps. MinDim must differ from MaxDim, otherwise the
    /// slope divides by zero.
    /// </summary>
    private float CalcInterpolatedPrice(float MyDim, float MinDim, float MaxDim, float MinPrice, float MaxPrice)
    {
      // Slope times size plus intercept. Example: steps 24→100 and 36→160, size 30: slope
      // (100-160)/(24-36)=5, so 5*30+100-5*24=130.
      return ((MinPrice - MaxPrice) / (MinDim - MaxDim)) * (MyDim) + MinPrice - (((MinPrice - MaxPrice) / (MinDim - MaxDim)) * MinDim);
    }

    /// <summary>
    /// Get all the PriceBooks that exist in the pricebooks table
    /// </summary>
    /// <returns>A collection of LookupRecords</returns>
    public PKPriceBookList GetAllPriceBooks()
    {
      using (SqlConnection pplusConn = this.GetSQLConnection())
      {
        // Lists the price books. This call does not take the instance lock.
        return DataAccessStatic.GetAllPriceBooks(pplusConn, true, m_eCurrentSchemaVersion);
      }
    }

    /// <summary>
    /// Sets up the RaptorDB attribute tables, two-key or three-key. The lookup-done flags and
    /// tables are passed by ref so later calls can reuse them.
    /// </summary>
    private void InitRaptorDB(bool twoAttrKey)
    {
      DataAccessStatic.InitRaptorDB(
        twoAttrKey,
        m_sLocker,
        m_bUseRaptorDB,
        m_iPKVersion,
        m_oPKDLLList,
        m_iCurrentBrandID,
        m_lBrands,
        m_sConfiguratorPath,
        ref m_eRaptorAttributeSchemaVersion,
        ref m_bLookedUpRaptorTwoKeyDBInfo,
        ref m_oAttributeTableTwoAttrKey,
        ref m_bLookedUpRaptorThreeKeyDBInfo,
        ref m_oAttributeTableThreeAttrKey);
    }

    /// <summary>
    /// Lookup the Attributes (Limits) based on Attrs 1 & 2 and then return a collection of database rows.
    /// </summary>
    /// <param name="Attr1">Attribute 1. Could be INSIDE_SIZE or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Attr2">Attribute 2. Could be MY_WIDTH or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="GroupID">Group ID to lookup Dynamic List by - Typically corresponds to which line item you are looking up the attribute for</param>
    /// <returns>Database rows containing Attributes 1, 2, and 3.</returns>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    /// <exception cref="DataAccessOpenConnectionException"></exception>
    /// <exception cref="Exception"></exception>
    public IDictionary<string, string> LookupAttributesByAttr1And2(string Attr1, string Attr2, int GroupID)
    {
      // Cached per attribute pair, group and effective day. Later changes to the effective time
      // within the same day reuse the cached entry.
      return m_oCache.RunCachedLookup(
        m_oCacheSettings,
        DataAccessCacheTimeToLiveSettings.CacheTypes.AttributeDictionary,
        string.Join("\0||\0",
          new object[] { Attr1, Attr2, GroupID, EffectiveOrCurrentDate.Date.Ticks.ToString() }),
        () =>
        {
          // RaptorDB is set up lazily on first use.
          if (m_bUseRaptorDB)
            InitRaptorDB(true);
          // Falls back to SQL whenever the RaptorDB two-key table is unavailable, even with
          // RaptorDB turned on.
          if (m_bUseRaptorDB && m_oAttributeTableTwoAttrKey != null)
          {
            return RaptorDataAccessStatic.LookupAttributeByAttribute1And2(m_oAttributeTableTwoAttrKey, m_eRaptorAttributeSchemaVersion,
                Attr1, Attr2, GroupID.ToString(), EffectiveOrCurrentDate.Date);
          }
          else
          {
            using (SqlConnection pplusConn = GetSQLConnection())
            {
              return DataAccessStatic.LookupAttributesByAttr1And2(Attr1, Attr2, GroupID, pplusConn, m_eCurrentSchemaVersion, EffectiveOrCurrentDate.Date, m_oCache, m_oCacheSettings);
            }
          }
        },
        pairs => DataAccessStatic.DictionaryToArray<string, string>(pairs),
        tuples => DataAccessStatic.ArrayToDictionary<string, string>(tuples)
      );
    }

    /// <summary>
    /// Lookup the Attributes (Limits) based on Attr1, Attr2, and Attr3, and then return a single.
    /// </summary>
    /// <param name="Attr1">Attribute 1. Could be INSIDE_SIZE or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Attr2">Attribute 2. Could be MY_WIDTH or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Attr3">Attribute 3. Could be "DIVIDED LITE" or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Group">Group ID to lookup Dynamic List by - Typically corresponds to which line item you are looking up the attribute for</param>
    /// <returns>The matching Attribute (Limit).</returns>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    /// <exception cref="DataAccessOpenConnectionException"></exception>
    /// <exception cref="Exception"></exception>
    public string LookupAttribute(string Attr1, string Attr2, string Attr3, string Group)
    {
      // The key includes the culture LCID because the result is translated. Without it, one
      // culture's text would be served to another.
      return m_oCache.RunCachedLookup(
        m_oCacheSettings,
        DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute,
        string.Join("\0||\0",
          new object[]
          {
            Attr1,
            Attr2,
            Attr3,
            Group,
            EffectiveOrCurrentDate.Date.Ticks.ToString(),
            CultureInfo.CurrentCulture.LCID
          }),
        () => LookupAttributeImplementation(Attr1, Attr2, Attr3, Group));
    }

    private string LookupAttributeImplementation(string Attr1, string Attr2, string Attr3, string Group)
    {
      // Always attempted. InitRaptorDB receives m_bUseRaptorDB and decides for itself.
      InitRaptorDB(false);
      if (m_bUseRaptorDB && m_oAttributeTableThreeAttrKey != null)
      {
        // RaptorDB reads are serialized on the instance lock. The SQL path below is not.
        lock (m_sLocker)
        {
          return RaptorDataAccessStatic.LookupAttribute(m_oAttributeTableThreeAttrKey, m_eRaptorAttributeSchemaVersion,
            Attr1, Attr2, Attr3, Group, EffectiveOrCurrentDate.Date);
        }
      }

      int iGroup;
      // A Group that is not an integer skips the database and leaves this empty, which is then
      // passed through translation.
      string ToReturn = "";
      if (int.TryParse(Group.Trim(), out iGroup))
      {
        using (SqlConnection pplusConn = GetSQLConnection())
        {
          ToReturn = DataAccessStatic.LookupAttributesImplementation(pplusConn, null, CurrentSchemaVersion, Attr1, Attr2, Attr3, iGroup,
              EffectiveOrCurrentDate.Date, m_oCache, m_oCacheSettings);
        }
      }
      // The translation key is "<Group>_<value>", so the same value can translate differently per
      // group.
      ToReturn = this.TranslateMessage(ToReturn, Group + "_" + ToReturn, TranslationTables.AttrValueTranslation, "AttrValueTranslation");

      return ToReturn;
    }

    /// <summary>
    /// Lookup the Filtering Table by Group Ids and return the defined Filter table columns.
    /// </summary>
    /// <param name="GroupID">Group ID to lookup Dynamic List by - Typically corresponds to which line item you are looking up the attribute for</param>
    /// <returns>Filtering Table - column definition</returns>
    [Obsolete("Use LookupQAFilteringTable to get the table data in rows instead of columns")]
    public List<List<string>> LookupFilteringTable(int GroupID)
    {
      List<List<string>> oLookupResults = null;
      // The creation, the lookup and the insert all run under the lock, so a second caller
      // missing the same GroupID finds the first caller's entry.
      lock (m_sLocker)
      {
        // This per-instance cache has no time-to-live. Entries live as long as the instance does.
        if (m_QuestionFilteringLookupTable == null)
          m_QuestionFilteringLookupTable = new Dictionary<int, List<List<string>>>();
        if (!m_QuestionFilteringLookupTable.TryGetValue(GroupID, out oLookupResults))
        {
          using (SqlConnection pplusConn = this.GetSQLConnection())
          {
            // Returns the legacy column-oriented shape of the filtering table.
            oLookupResults = DataAccessStatic.LookupQAFilteringTableLegacy(pplusConn, GroupID, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
            m_QuestionFilteringLookupTable.Add(GroupID, oLookupResults);
          }
        }
      }

      return oLookupResults;
    }

    /// <summary>
    /// Lookup the Filtering Table by Group Ids and return the defined Filter table rows as string[][].
    /// Important: The data stored in the filtering table of DESC/ALT_DESC and KEY/ALT_KEY columns will NOT be translated, the data will be returned with their original format defined in the DB
    /// </summary>
    /// <param name="groupId">Group ID</param>
    /// <returns>Filtering Table data - rows definition</returns>
    /// <exception cref="InvalidOperationException"></exception>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    public string[][] LookupQAFilteringTable(int groupId)
    {
      // This key has no date part, so results are reused across effective dates until the cache
      // expires them.
      return m_oCache.RunCachedLookup(
        m_oCacheSettings,
        DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute,
        string.Join("\0||\0", new[] { "FullAttributeRecordsStringArray", groupId.ToString() }),
        () =>
        {
          lock (m_sLocker)
          {
            using (var pplusConn = GetSQLConnection())
            {
              return DataAccessStatic.LookupQAFilteringTable(pplusConn, groupId, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
            }
          }
        });
    }

    /// <summary>
    /// Lookup the complete set of Warehouse Filtering records belonging to a specific group
    /// </summary>
    /// <param name="groupId">Group ID</param>
    /// <returns>A list containing each unique Qualifier Attribute in warehouse filtering for the group across all Header Attribute values.</returns>
    /// <exception cref="InvalidOperationException"></exception>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    public IReadOnlyList<FullAttributeRecord> GetAttributeRecords(int groupId)
    {
      // Cached per group and effective day.
      return m_oCache.RunCachedLookup(
        m_oCacheSettings,
        DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute,
        string.Join("\0||\0", new[] { "FullAttributeRecords", groupId.ToString(), EffectiveOrCurrentDate.Date.Ticks.ToString() }),
        () =>
        {
          lock (m_sLocker)
          {
            using (var pplusConn = GetSQLConnection())
            {
              return DataAccessStatic.GetAttributeRecords(pplusConn, groupId, EffectiveOrCurrentDate, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
            }
          }
        });
    }

    /// <summary>
    /// Lookup the complete set of warehouse filtering records matching some header attribute
    /// </summary>
    /// <param name="groupId">Group ID to lookup Dynamic List by - Typically corresponds to which line item you are looking up the attribute for</param>
    /// <param name="attr1">Header Attribute Value to match</param>
    /// <returns>A list containing the attribute records lookup result</returns>
    /// <exception cref="InvalidOperationException"></exception>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    public IReadOnlyList<FullAttributeRecord> LookupAttributesByAttr1(int groupId, string attr1)
    {
      // Cached per group, header value and effective day.
      return m_oCache.RunCachedLookup(
        m_oCacheSettings,
        DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute,
        string.Join("\0||\0", new[] { "LookupAttributesByAttr1", groupId.ToString(), attr1, EffectiveOrCurrentDate.Date.Ticks.ToString() }),
        () =>
        {
          lock (m_sLocker)
          {
            using (var pplusConn = GetSQLConnection())
            {
              return DataAccessStatic.LookupAttributesByAttr1(pplusConn, groupId, attr1, EffectiveOrCurrentDate, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
            }
          }
        });
    }

    /// <summary>
    /// Looks up the list of group ids that the current user belongs to.
    /// </summary>
    /// <returns>The client grouping ids.</returns>
    public HashSet<int> GetClientGroupingIds()
    {
      // The returned set is a new copy, so callers may change it without affecting the source.
      lock (m_sLocker)
      {
        using (SqlConnection pplusConn = this.GetSQLConnection())
        {
          return new HashSet<int>(DataAccessStatic.GetClientGroupingIds(pplusConn, null, this.oClientInfo, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings));
        }
      }
    }

    /// <summary>
    /// Lookup Price based on the Primary Key (PriceCode, PriceGroup) and the Limits and *Then return based on which attributes were searched on:*
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Attr1">Attribute 1. Could be INSIDE_SIZE or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Attr2">Attribute 2. Could be MY_WIDTH or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <param name="bizSegment">The BizSegment for pricing rules.  Leave as an empty string to ignore BizSegment in pricing.</param>
    /// <returns>Price.</returns>
    /// <exception cref="Exception"></exception>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    /// <exception cref="DataAccessOpenConnectionException"></exception>
    /// <exception cref="ApplicationException"></exception>
    public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook, string bizSegment)
    {
      // Cached per code, group, attributes, book, BizSegment and effective day. Within the TTL,
      // later database changes are not seen.
      return m_oCache.RunCachedLookup(
        m_oCacheSettings,
        DataAccessCacheTimeToLiveSettings.CacheTypes.Pricing,
        string.Join("\0||\0", new object[] { PriceCode, PriceGroup, Attr1, Attr2, priceBook, bizSegment, EffectiveOrCurrentDate.Date.Ticks.ToString() }),
        () =>
        {
          lock (m_sLocker)
          {
            using (SqlConnection pplusConn = GetSQLConnection())
            {
              return DataAccessStatic.LookupPricingAttr(pplusConn, true, null, m_eCurrentSchemaVersion,
                PriceCode, PriceGroup, Attr1, Attr2, priceBook, bizSegment, EffectiveOrCurrentDate, m_oCache, m_oCacheSettings);
            }
          }
        });
    }

    /// <summary>
    /// Lookup Price based on the Primary Key (PriceCode, PriceGroup) and the Limits and *Then return based on which attributes were searched on:*
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Attr1">Attribute 1. Could be INSIDE_SIZE or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Attr2">Attribute 2. Could be MY_WIDTH or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="priceBook">Price Book. Which price book to lookup prices on (0: default, 1: alternate 1, 2: alternate 2).</param>
    /// <returns>Price.</returns>
    /// <exception cref="Exception"></exception>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    /// <exception cref="DataAccessOpenConnectionException"></exception>
    /// <exception cref="ApplicationException"></exception>
    public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook)
    {
      // An empty BizSegment means BizSegment is ignored in pricing.
      return this.LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, priceBook, string.Empty);
    }

    /// <summary>
    /// Lookup Price based on the Primary Key (PriceCode, PriceGroup) and the Limits and *Then return based on which attributes were searched on:*
    /// </summary>
    /// <param name="PriceCode">Price Code (stored procedure, item number, etc.).</param>
    /// <param name="PriceGroup">ProductGroup that the item refers to (9 for windows, 10 for accessories for example ).</param>
    /// <param name="Attr1">Attribute 1. Could be INSIDE_SIZE or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <param name="Attr2">Attribute 2. Could be MY_WIDTH or any numeric value defined by customer like Material Type, RAL Code etc.</param>
    /// <returns>Price.</returns>
    /// <exception cref="Exception"></exception>
    /// <exception cref="PopulateAttributesException"></exception>
    /// <exception cref="ParadigmException"></exception>
    /// <exception cref="DataAccessOpenConnectionException"></exception>
    /// <exception cref="ApplicationException"></exception>
    public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2)
    {
      // Price book 0 is the default book.
      return this.LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, 0);
    }

    /// <summary>
    /// Retrieves the format of the attribute lookup table from the database.
    /// </summary>
    /// <param name="attributesTableType">Attribute lookup type</param>
    /// <param name="groupId">Group id</param>
    /// <returns>
    /// Attribute lookup table format.
    /// </returns>
    public AttributesTableFormat GetAttributeTableFormat(AttributesTableType attributesTableType, int groupId)
    {
      // The lock is not taken here. The helper is given the shared cache.
      using (var connection = GetSQLConnection())
      {
        return DataAccessStatic.GetAttributeTableFormat(connection, attributesTableType, groupId, CurrentSchemaVersion, m_oCache, m_oCacheSettings);
      }
    }

    /// <summary>
    /// Returns the WindowSets
    /// </summary>
    /// <param name="TreeID">The TreeID of the set to load.</param>
    /// <returns>A Collection of WindowSets.</returns>
    public ArrayList GetWindowSets(int TreeID)
    {
      // Legacy ArrayList form of GetWindowSetImages.
      return this.GetWindowSetImages(TreeID).ToArrayList();
    }

    /// <summary>
    /// Returns the WindowSets
    /// </summary>
    /// <param name="TreeID">The TreeID of the set to load.</param>
    /// <returns>A Collection of WindowSets.</returns>
    public WindowSetImagesList GetWindowSetImages(int TreeID)
    {
      lock (m_sLocker)
      {
        // The retry wrapper supplies the connection and re-runs the whole lookup on retry. The
        // filtered set cache is updated through the ref.
        return m_Retry.ExecuteWithRetry(pplusConn => DataAccessStatic.GetWindowSetImages(
          TreeID,
          null,
          true,
          this.sSecurityXML,
          null,
          pplusConn,
          this.m_oAppConfig,
          this.UsedProductGroupObjectFilterTypes,
          this.m_oProductGroupHelper,
          this.ProductGroups,
          this.oClientInfo,
          this.oUser,
          this.m_eWebContext,
          this.m_sBizSegmentCode,
          this.m_iCurrentBrandID,
          this.m_bEnableTranslator,
          this.m_oTranslator,
          this.CurrentSchemaVersion,
          ref this.m_FilteredWindowSetsCache,
          this.CentralizedProductFilterRules,
          this.m_oCache,
          this.m_oCacheSettings));
      }
    }

    /// <summary>
    /// Get a windowsets alternate description
    /// </summary>
    /// <param name="WindowSetID">The window set id.</param>
    /// <returns>The window set's name.</returns>
    public string GetWindowSetFullName(int WindowSetID)
    {
      // Returns an empty string when no window set with this ID exists.
      lock (m_sLocker)
      {
        string ToReturn = "";
        SqlCommand pplusCommand;
        using (SqlConnection pplusConn = this.GetSQLConnection())
        {
          // The translated alternate description takes precedence over the stored name.
          var translatedAlternateDescription =
            DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WindowSetID, new OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, null, m_oCache, m_oCacheSettings);
          // Returning here skips the name query. The using block still disposes the connection.
          if (translatedAlternateDescription != null)
            return translatedAlternateDescription;

          // Newer schemas read the name through a stored procedure. Older ones query the table
          // directly.
          if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.FortyFourth)
          {
            pplusCommand = new SqlCommand("GetWindowSetName", pplusConn);
            pplusCommand.CommandType = CommandType.StoredProcedure;
            SqlParameter param = new SqlParameter("@WindowSetID", SqlDbType.Int);
            param.Value = WindowSetID;
            pplusCommand.Parameters.Add(param);
          }
          else
          {
            pplusCommand = new SqlCommand("select Name from windowsets  with (NOLOCK) where windowsetID = @WindowsetID", pplusConn);
            pplusCommand.CommandType = CommandType.Text;
            // The ID is bound as a string and SQL Server converts it for the comparison.
            pplusCommand.Parameters.AddWithValue("@WindowsetID", WindowSetID.ToString());
          }
          // Ensures whichever command was built is disposed.
          using (pplusCommand)
          {
            // CloseConnection closes the connection when the reader closes, before the outer using
            // disposes it.
            using (SqlDataReader pplusReader = pplusCommand.ExecuteReader(CommandBehavior.CloseConnection))
            {
              // Only the first row's NAME is used. A DBNull there fails the string cast.
              if (pplusReader.Read())
                ToReturn = (String)pplusReader["NAME"];
            }
          }
        }
        return ToReturn;
      }
    }
  }
}
