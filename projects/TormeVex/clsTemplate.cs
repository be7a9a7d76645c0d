/*
 * A saved quote template: a quote that also carries its own ID, name, description, active flag and
 * client ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class clsTemplate : Quotation.Quote
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public bool Active { get; set; }
        public Guid ClientID { get; set; }

    }
}
