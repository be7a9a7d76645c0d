using TormeVex;
using System;
using System.Threading;

namespace ZALDETIA.SchedulerNET
{
	public static class CacheConstants
	{
	    public const string CONTACT_HEADER = "CONTACT";
	    public const string LI_ADDITIONAL_DRAWING = "LI_ADDITIONAL_DRAWING";
	    public const string LI_SPECIAL_ORDER_DRAWING = "LI_SPECIAL_ORDER_DRAWING";
	    public const string LI_UNIT_DRAWING = "LI_UNIT_DRAWING";
	    public const string LIM_ADDITIONAL_DRAWING = "LIM_ADDITIONAL_DRAWING";
	    public const string LIM_UNIT_DRAWING = "LIM_UNIT_DRAWING";
	    public const string QUOTE_HEADER = "QUOTE_HEADER";
	    public const string QUOTE_NOTES = "QUOTE_NOTES";
	    public const string LI_NOTES = "LI_NOTES";
	    public const string LI_EXTRA_DATA = "LI_EXTRA_DATA";

	    /// <summary>
	    /// Static but not readonly, so any code can change the expiry. The change affects only
	    /// caches created afterwards.
	    /// </summary>
	    public static System.TimeSpan DEFAULT_SLIDING_EXPIRATION = System.TimeSpan.FromHours(1);

	}

	public static class QuoteHeaderCache
	{
		private static Lazy<CachedTemporaryDataList> _cache;

		#region Constructor(Static)
		/// <summary>
		/// Constructor
		/// </summary>
		static QuoteHeaderCache()
		{
			// The cache is built on first use, under a lock, so all threads share one instance. An
			// exception thrown by the factory is cached and thrown again on every later access.
			_cache = new Lazy<CachedTemporaryDataList>(() => new CachedTemporaryDataList(CacheConstants.QUOTE_HEADER, CacheConstants.DEFAULT_SLIDING_EXPIRATION, null), LazyThreadSafetyMode.ExecutionAndPublication);
		}
		#endregion

		/// <summary>
		/// Add a quote header
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="quoteHeader"></param>
		public static void AddQuoteHeader(System.Guid quoteID, string quoteHeader)
		{
			// The Guid overloads use ToString, which gives the "D" format. Keys added as strings
			// in another format will not match them.
			AddQuoteHeader(quoteID.ToString(), quoteHeader);
		}

		public static void AddQuoteHeader(string quoteID, string quoteHeader)
		{
			_cache.Value.Add(new TemporaryData() { Key1 = quoteID, DataSource = quoteHeader });
		}

		/// <summary>
		/// Does the cache contain quoteheader?
		/// </summary>
		/// <param name="quoteID"></param>
		/// <returns></returns>
		public static bool ContainsQuoteHeader(string quoteID)
		{
			return _cache.Value.Contains(quoteID);
		}

		/// <summary>
		/// Gets the quote header
		/// </summary>
		/// <param name="quoteID"></param>
		/// <returns></returns>
		public static string GetQuoteHeader(System.Guid quoteID)
		{
			return GetQuoteHeader(quoteID.ToString());
		}

		public static string GetQuoteHeader(string quoteID)
		{
			// A miss returns null rather than throwing, so callers must check for it.
			var result = _cache.Value.FindBy(quoteID);
			if (result == null) return null;

			return result.DataSource.ToString();

		}

		/// <summary>
		/// Gets the quote header value that is in the dbo.financial.quote_header field value by the backend name.
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="backendName"></param>
		/// <returns></returns>
		public static string GetQuoteHeaderValue(string quoteID, string backendName)
		{
			// Returns null if the quote is not cached at all.
			string functionResult = null;
			bool isBackendNameMatch = false;
			var temporaryData = _cache.Value.FindBy(quoteID);
			if (temporaryData != null)
			{
				if (temporaryData.TemporaryDataKeyList.Count > 0)
				{
					var resultTemp = temporaryData.TemporaryDataKeyList.FindBy(backendName);
						// A backend name is parsed from the XML only once. After that, the answer
						// is stored on the entry and reused.
						if (resultTemp != null)
					{
						functionResult = resultTemp.DataResult.ToString();
					}
					else
					{
						isBackendNameMatch = true;
					}
				}
				else
				{
					isBackendNameMatch = true;
				}

				if (isBackendNameMatch == true)
				{
					//not cached yet: read the value from the header xml and keep it

					functionResult = QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteID, temporaryData.DataSource.ToString(), backendName);

					var tempDataKey = new TemporaryDataKey(backendName, functionResult);
					temporaryData.TemporaryDataKeyList.Add(tempDataKey);

				}

			}

			return functionResult;
		}
	}

}
