/*
 * Location-related data types for lists, sorting and storage. SubLocation keeps a nullable ID that
 * SubLocationIDValue turns into 0 for storage. It sorts by Name and has factories for "no
 * sub-location" entries with ID 0. ParentLocationInfo uses a null ID to mark an all-locations
 * entry, which displays as empty text and sorts ahead of real locations. Branch serializes a fixed
 * subset of its fields to a Location XML element, while ParentBranch and Department are plain
 * field holders with Name as their display text.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Provides a collection of information about a specific sub-location in the system.
    /// </summary>
    public class SubLocation : IComparable<SubLocation>
    {
        /// <summary>
        /// This is the Name given to a blank entry when GetBlankEntry is called with true.
        /// </summary>
        public const string NO_SUBLOCATION_FROM_TEXT = "(None)";

        #region Properties

        /// <summary>
        /// A null ID and an ID of 0 both come out as 0 through SubLocationIDValue.
        /// </summary>
        public int? ID { get; set; }

        public int LocationID { get; set; }

        public string Name { get; set; }

        public string Code { get; set; }

        public int BackflushOrder { get; set; }

        public bool BackflushPriority { get; set; }

        /// <summary>
        /// This is for sub locations returned from Scheduler.ServiceAccess.
        /// If using the data from Scheduler.Core.Locations.GetNonDeletedSubLocations it will be ignored.
        /// </summary>
        public bool IsDeleted { get; set; }

        /// <summary>
        /// A null Name displays as empty text, so a list control never receives null.
        /// </summary>
        public override string ToString()
        {
            return Name ?? string.Empty;
        }

        #endregion

        /// <summary>
        /// This should be the only way to get the ID of a sub location for DB purposes.
        /// </summary>
        public int SubLocationIDValue => ID ?? 0;

        /// <summary>
        /// This ordering is a culture-sensitive comparison of Name. It throws when this Name or the
        /// other object is null, while a null other.Name counts as smaller.
        /// </summary>
        public int CompareTo(SubLocation other)
        {
            return Name.CompareTo(other.Name);
        }
        /// <summary>
        /// Optional parameter determines if name is "(None)" or not
        /// </summary>
        /// <param name="FromNoneSubLocation"></param>
        /// <returns>A SubLocation with no sublocation linked</returns>
        public static SubLocation GetBlankEntry(bool FromNoneSubLocation)
        {
            // The blank entry has ID 0, so SubLocationIDValue gives 0, the same value as for a
            // null ID. The other properties keep their defaults, which means IsDeleted is false
            // and BackflushOrder is 0.
            return new SubLocation {ID = 0, LocationID = 0, Name = FromNoneSubLocation ? NO_SUBLOCATION_FROM_TEXT: string.Empty};
            
        }
        /// <summary>
        /// Default Name is string.Empty (ie No-Sublocation will have Name = string.Empty)
        /// </summary>
        /// <returns></returns>
        public static SubLocation GetBlankEntry()
        {
            // Calling this with false gives an empty Name instead of "(None)".
            return GetBlankEntry(false);
        }

    }

    /// <summary>
    /// Container class that allows creating entries in LocationsComboBox for a location
    /// </summary>
    public class ParentLocationInfo : System.IComparable<ParentLocationInfo>
    {
        /// <summary>
        /// A null ID creates the all-locations entry that ForAllLocations reports.
        /// </summary>
        public ParentLocationInfo(int? ID, string Name)
        {
            this.ID = ID;
            this.Name = Name;
        }

        public int? ID;
        public string Name;

        public bool ForAllLocations
        {
            get { return !ID.HasValue; }
        }
        public override string ToString()
        {
            // The all-locations entry always shows empty text whatever Name holds, and a real
            // location with a null Name also shows empty text.
            return ID.HasValue ? Name ?? string.Empty : "";
        }

        /// <summary>
        /// The cases are: both IDs null gives 0; only this ID null gives -1, which sorts the
        /// all-locations entry first; only the other ID null gives 1. When both IDs are present,
        /// the names decide, and the numeric IDs are never compared.
        /// </summary>
        public int CompareTo(ParentLocationInfo other)
        {
            int retVal;
            //We ignore the comparison in case of null keys where all bets come off
            if ((ID.HasValue == false) || (other.ID.HasValue == false))    
                if ((ID.HasValue == false) && (other.ID.HasValue == false))
                {
                    retVal = 0;
                }
                else if (ID.HasValue == false)
                {
                    retVal = -1;    //We put null key entry at the top of the list
                }
                else
                {
                    retVal = 1; //other.ID.HasValue == false so current is smaller and other entry goes over it
                }
            else
            {
                // When both IDs are set, a null Name on this entry throws here.
                retVal = Name.CompareTo(other.Name);
            }
            return retVal;
        }

        
    }

    ///**************************************************
    ///*    Branch class
    ///**************************************************/
    public class Branch
    {
        public int ID;  // Freight Branch ID
        public string Name;  //Freight Branch Name
        public string Code;
        public string Address1;
        public string Address2;
        public string City;
        public string State;
        public string Zip;
        public int CountryCode;
        public string Phone;
        public string Fax;
        public string Email;
        public bool IsActive; 
        public int CompanyID;
        public int ParentBranchID;
        public string BranchName; // Freight Parent Branch Name
        /// <summary>
        /// The default is LocationType.Both, set in the constructor.
        /// </summary>
        public ZALDETIA.SchedulerNET.LocationType LocationType;
        public bool InventoryIncludedForReleaseWarnings;

        /// <summary>
        /// All strings start empty and IsActive starts true, so a new Branch serializes without
        /// null text fields.
        /// </summary>
        public Branch()
        {
            ID = 0;
            Name = String.Empty;
            Code = String.Empty;
            Address1 = String.Empty;
            Address2 = String.Empty;
            City = String.Empty;
            State = String.Empty;
            Zip = String.Empty;
            CountryCode = 0;
            Phone = String.Empty;
            Fax = String.Empty;
            Email = String.Empty;
            IsActive = true;
            CompanyID = 0;
            ParentBranchID = 0;
            BranchName = String.Empty;
            this.LocationType = LocationType.Both;
            InventoryIncludedForReleaseWarnings = false;
        }

        public override string ToString()
        {
            return Name;
        }

        /// <summary>
        /// The Location element gets its child elements in the fixed order below. BranchName is
        /// written under the element name "Branch", and CountryCode, IsActive, CompanyID and
        /// ParentBranchID are not written at all.
        /// </summary>
        public string GetSerialization()
        {
            //Create XML Serialization for procedure call...
            System.Text.StringBuilder serialStr = new System.Text.StringBuilder();

            System.Xml.XmlWriter Writer = System.Xml.XmlWriter.Create(serialStr, CommonLibrary.XmlSettingHelper.GetSettings());

            Writer.WriteStartElement("Location");

            Writer.WriteStartElement("ID");
            // ID is written as decimal text, so the default branch gives "0".
            Writer.WriteString(this.ID.ToString());
            Writer.WriteEndElement();

            Writer.WriteStartElement("Name");
            // WriteString escapes markup characters, so names containing "&" or "<" produce valid
            // XML text.
            Writer.WriteString(this.Name);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Code");
            Writer.WriteString(this.Code);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Address1");
            Writer.WriteString(this.Address1);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Address2");
            Writer.WriteString(this.Address2);
            Writer.WriteEndElement();

            Writer.WriteStartElement("City");
            Writer.WriteString(this.City);
            Writer.WriteEndElement();

            Writer.WriteStartElement("State");
            Writer.WriteString(this.State);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Zip");
            Writer.WriteString(this.Zip);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Phone");
            Writer.WriteString(this.Phone);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Fax");
            Writer.WriteString(this.Fax);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Email");
            Writer.WriteString(this.Email);
            Writer.WriteEndElement();

            Writer.WriteStartElement("Branch");
            Writer.WriteString(this.BranchName);
            Writer.WriteEndElement();

            Writer.WriteStartElement("LocationType");
            // The enum is written by member name, for example "Both" for the default.
            Writer.WriteString(this.LocationType.ToString());
            Writer.WriteEndElement();

            Writer.WriteStartElement("InventoryIncludedForReleaseWarnings");
            // Boolean.ToString writes "True" or "False" with a capital letter, not the lowercase
            // XML Schema form, so the reader must accept that casing.
            Writer.WriteString(this.InventoryIncludedForReleaseWarnings.ToString());
            Writer.WriteEndElement();

            Writer.WriteEndElement();

            Writer.Flush();
            // Flush and Close push all buffered output into serialStr before it is read.
            Writer.Close();

            return serialStr.ToString();
        }
    }

    ///**************************************************
    ///*    ParentBranch class
    ///**************************************************/
    public class ParentBranch
    {

        public int ID;  // Freight Parent Branch ID
        public string Name;  // Freight Parent Branch Name
        public string Code;
        public string Address1;
        public string Address2;
        public string City;
        public string State;
        public string Zip;
        public int CountryCode;
        public string Phone;
        public string Fax;
        public string Email;
        public bool IsActive = true;
        public int CompanyID;
        public string ShippingBranchID;
        public int BoneyardDefaultLocationID;
        public int BoneyardDefaultGroupID;
        public bool DefaultBranch;

        /// <summary>
        /// All strings start empty, but ShippingBranchID is the text form of Guid.Empty rather than
        /// an empty string or null.
        /// </summary>
        public ParentBranch()
        {
            ID = 0;
            this.Name = String.Empty;
            Code = String.Empty;
            Address1 = String.Empty;
            Address2 = String.Empty;
            City = String.Empty;
            State = String.Empty;
            Zip = String.Empty;
            CountryCode = 0;
            Phone = String.Empty;
            Fax = String.Empty;
            Email = String.Empty;
            IsActive = true;
            CompanyID = 0;
            ShippingBranchID = System.Guid.Empty.ToString();
            BoneyardDefaultGroupID = 0;
            BoneyardDefaultLocationID = 0;
            DefaultBranch = false;
        }

        public override string ToString()
        {
            return Name;
        }
    }

    ///**************************************************
    ///*    Department class
    ///**************************************************/
    public class Department
    {
        public int ID;  // Freight Department ID
        public int BranchID;  
        public string Name;

        /// <summary>
        /// Department has no constructor, so Name is null until assigned and the display text is
        /// then null. ID and BranchID start at 0.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
