/*
 * One log entry to display: which token, user and machine, and when it was entered.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TokenRemotingMessageLogDisplay
    {
        public long TokenID { get; set; }
        public string UserName { get; set; }
        public string MachineName { get; set; }
        public DateTime EntryDate { get; set; }

    }
}
