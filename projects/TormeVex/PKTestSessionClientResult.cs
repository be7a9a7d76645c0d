/*
 * One client's result for a test case in a session: price, availability, a message, and the
 * returned price modifiers and attributes.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestSessionClientResult
    {
        public Guid SessionID { get; set; }
        public Guid TestCaseID { get; set; }
        public Guid ClientID { get; set; }
        /// <summary>
        /// Nullable, so a missing price stays distinct from zero.
        /// </summary>
        public decimal? Price { get; set; }
        public bool IsAvailable { get; set; }
        public string Message { get; set; }
        public PKTestPriceModList PriceMods { get; set; }
        public PKTestAttributeList Attributes { get; set; }

    }
}
