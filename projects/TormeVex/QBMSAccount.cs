/*
 * Holds an account name, its integration group and a connection ticket as three settable strings,
 * each null until set.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QBMSAccount
    {
        public string IntegrationGroup { get; set; }
        public string AccountName { get; set; }
        public string ConnectionTicket { get; set; }

    }
}
