/*
 * A settable data record of a sales rep: commission, IDs, code, name, notes, linked user, extra
 * data, active flag, integration ID, territory and a client extra field.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SalesRep
    {
        public double Commission { get; set; }

        public Guid SalesRepID { get; set; }
        public string SalesRepCode { get; set; }
        public string RepName { get; set; }
        public string Notes { get; set; }
        public Guid UserID { get; set; }
        public string ExtraData { get; set; }
        /// <summary>
        /// Active is held as a string, not a bool.
        /// </summary>
        public string Active { get; set; }
        public string IntegrationID { get; set; }
        public int SalesTerritoryID { get; set; }
        public string AssociatedClientExtraField1 { get; set; }

    }
}
