/*
 * Identifies the user behind a grouping change, by user ID only.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingChangeUserDetails
    {
        public Guid UserID { get; set; }

    }
}
