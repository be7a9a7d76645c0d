/*
 * One store, by ID and name, in a grouping change.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingChangeStoreDetails
    {
        public Guid StoreID { get; set; }
        public string StoreName { get; set; }


    }
}
