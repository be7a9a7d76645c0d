/*
 * Turns raw database values into strings, ints, Guids and dates, where null or DBNull gives an
 * empty string, Guid.Empty or the caller's default.
 */
using System;

namespace ZALDETIAShared.Components
{
	/// <summary>
	/// Converts values read from the database: NULL, and values that do not convert, give
	/// the default.
	/// </summary>
	public static class DataManager
	{
		public static string ConvertToString(object value)
		{
			return value == null || value == DBNull.Value ? String.Empty : value.ToString();
		}

		public static int ConvertToInteger(object value, int defaultValue)
		{
			int result;
			if (value == null || value == DBNull.Value)
				return defaultValue;
			// Parsing goes through ToString, so "12.5" or a number beyond the Int32 range, such as
			// 3000000000, gives the default.
			return Int32.TryParse(value.ToString(), out result) ? result : defaultValue;
		}

		public static Guid ConvertToGuid(object value)
		{
			if (value is Guid)
				return (Guid)value;
			Guid result;
			// DBNull fails TryParse here, so it also gives Guid.Empty.
			return value != null && Guid.TryParse(value.ToString(), out result) ? result : Guid.Empty;
		}

		public static DateTime ConvertToDateTime(object value, DateTime defaultValue)
		{
			if (value is DateTime)
				return (DateTime)value;
			DateTime result;
			return value != null && DateTime.TryParse(value.ToString(), out result) ? result : defaultValue;
		}
	}
}
