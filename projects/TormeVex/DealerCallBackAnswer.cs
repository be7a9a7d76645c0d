/*
 * Holds a dealer vendor's call-back answer: whether call-back is allowed, its last date, and the
 * yes and no click counts.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class DealerCallBackAnswer
    {
        public bool AllowFENMEROCallBack { get; set; }
        public DateTime AllowFENMEROCallBackLastDate { get; set; }
        public int DealerVendorID { get; set; }
        public int NumYesClicks { get; set; }
        public int NumNoClicks { get; set; }

    }
}
