/*
 * Holds quote notes, an order comment, a requested date and line notes keyed by Guid, whose
 * dictionary starts empty rather than null.
 */
using System;
using System.Collections.Generic;
using CommonLibrary;

namespace PrineDex
{
    public class WFQNotes
    {
        public string QuoteNotes { get; set;}
        public string OrderComment { get; set;}
        public DateTime DateRequested { get; set; }
        public Dictionary<Guid, string> LineNotes { get; set;} = new Dictionary<Guid, string>();
    }
}
