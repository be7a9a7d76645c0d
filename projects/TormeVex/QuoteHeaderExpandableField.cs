/*
 * One value that can be chosen for an expandable quote header field, with its description and
 * active, internal-only and external-only flags.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteHeaderExpandableField
    {
        public int ID { get; set; }
        public string Value { get; set; }
        public string Description { get; set; }
        public bool Active { get; set; }
        public bool InternalOnly { get; set; }
        public bool ExternalOnly { get; set; }

    }
}
