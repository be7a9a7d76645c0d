using System;

namespace TormeVex
{
    /// <summary>A day on which nothing ships (a holiday or a weekend day), a row of ExcludedDates.</summary>
    public class ExcludedDates
    {
        public int ID { get; set; }
        public DateTime ExcludedDay { get; set; }
    }
}
