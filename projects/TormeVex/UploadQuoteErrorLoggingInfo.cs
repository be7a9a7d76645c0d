using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class UploadQuoteErrorLoggingInfo
    {
        public NameGuidValues QuoteInfo { get; set; }



    }
}
