using System;
using System.Collections.Generic;
namespace TormeVex.Preferences
{
    public class PricingProfile
    {
        /// <summary>What a pricing profile is associated with.</summary>
        public enum AssociationTypes
        {
            Client,
            ClientGrouping,
            User
        }

        public Preferences.clsPreferencesList ProfilePreferenceGroups { get; set; } = new Preferences.clsPreferencesList();

        public List<PricingProfileAssociation> ProfileAssociations { get; set; }

        public int ProfileID { get; set; }
        public string Name { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public Quotation.MarkupTypes MarkupType { get; set; }

    }
}
