using System;

namespace TormeVex
{
    /// <summary>Lead times as the database stores them (days; NULL for none).</summary>
    public static class LeadTimeStatic
    {
        public static int GetLeadTimeFromDatabaseValue(object value)
        {
            return value == null || value == DBNull.Value ? 0 : Convert.ToInt32(value);
        }
    }
}
