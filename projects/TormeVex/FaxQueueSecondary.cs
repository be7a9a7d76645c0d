/*
 * Holds one secondary entry of a queued fax: an ID and text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class FaxQueueSecondary
    {
        public Guid ID { get; set; }
        public string Secondary { get; set; }

    }
}
