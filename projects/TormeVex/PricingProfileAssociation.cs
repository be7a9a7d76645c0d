using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PricingProfileAssociation
    {
        public Guid AssociationID { get; set; }


    }
}
