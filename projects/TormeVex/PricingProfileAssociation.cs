using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PricingProfileAssociation
    {
        public string AssociationType { get; set; }

        public Guid AssociationID { get; set; }


    }
}
