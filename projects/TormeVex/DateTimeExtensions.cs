using System.Collections.Generic;
using System;

namespace TormeVex
{
    public static class DateTimeExtensions
    {
        /// <summary>The latest date a SQL Server smalldatetime column holds, whatever the date it is called on.</summary>
        public static DateTime MaxValueForSmallDateTime(this DateTime value)
        {
            return new DateTime(2079, 6, 6, 23, 59, 0);
        }

        /// <summary>The earliest date a SQL Server smalldatetime column holds, whatever the date it is called on.</summary>
        public static DateTime MinValueForSmallDateTime(this DateTime value)
        {
            return SQLHelper.GetMinSmallDateTime();
        }
    }
}
