using System;

namespace TormeVex
{
    public static class DateTimeExtensions
    {
        /// <summary>The earliest date a SQL Server smalldatetime column holds, whatever the date it is called on.</summary>
        public static DateTime MinValueForSmallDateTime(this DateTime value)
        {
            return SQLHelper.GetMinSmallDateTime();
        }
    }
}
