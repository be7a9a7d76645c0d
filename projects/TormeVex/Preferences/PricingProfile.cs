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

        public PricingProfilePreferenceGroups ProfilePreferenceGroups { get; set; } = new PricingProfilePreferenceGroups();

        /// <summary>The profile's values were edited for one contact: it is saved by its groups, not by its ID.</summary>
        public bool Overridden { get; set; }

        public List<PricingProfileAssociation> ProfileAssociations { get; set; } = new List<PricingProfileAssociation>();

        public int ProfileID { get; set; }
        public string Name { get; set; }
        public DateTime StartDate { get; set; }
        /// <summary>MaxValue, ZALDETIA.RemoteDataAccessSQL's open end (a NULL EndDate, read as no date and saved as NULL), when the profile has none.</summary>
        public DateTime EndDate { get; set; } = DateTime.MaxValue;
        public Quotation.MarkupTypes MarkupType { get; set; }

        /// <summary>Today lies between the start and end dates, both included, as ZALDETIA.RemoteDataAccessSQL's profile list selects them.</summary>
        public bool IsActiveToday()
        {
            return DateTime.Today >= StartDate.Date && DateTime.Today <= EndDate.Date;
        }

    }
}
