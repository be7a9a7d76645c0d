/*
 * One displayed entry of the remoting message audit log: record ID, token, event code, user,
 * machine and entry date.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AuditRemotingMessageLogDisplay
    {
        public int ID { get; set; }
        public long TokenID { get; set; }
        public int Event { get; set; }
        public string UserName { get; set; }
        public string MachineName { get; set; }
        public DateTime EntryDate { get; set; }

    }
}
