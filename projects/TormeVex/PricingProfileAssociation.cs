using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PricingProfileAssociation
    {
        public PricingProfile.AssociationTypes AssociationType { get; set; }

        public Guid AssociationID { get; set; }


    }
}
