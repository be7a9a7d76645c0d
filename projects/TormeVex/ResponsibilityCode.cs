/*
 * A settable data record: an ID, code text, description, start and end dates, and an
 * order-management flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ResponsibilityCode
    {
        public int ID { get; set; }
        public string Code { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// Both dates hold DateTime.MinValue until set.
        /// </summary>
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public bool AllowOnOrderMgmt { get; set; }

    }
}
