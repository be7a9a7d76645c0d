/*
 * Data only: machine and user IDs, an application version number, and a NameGuidValues of quote
 * details.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class UploadQuoteErrorLoggingInfo
    {
        public Guid MachineID { get; set; }
        public Guid UserID { get; set; }
        public int ApplicationVersion { get; set; }

        public NameGuidValues QuoteInfo { get; set; }



    }
}
