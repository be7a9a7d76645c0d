/*
 * Links a pricing profile to a client, a client grouping or a user by that one's ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Preferences
{
    public class PricingProfileAssociation
    {
        public PricingProfile.AssociationTypes AssociationType { get; set; }

        public Guid AssociationID { get; set; }


    }
}
