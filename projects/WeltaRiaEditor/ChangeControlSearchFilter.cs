/*
 * Defines data types for change-control records and for the criteria used to search them:
 * ChangeControlChange holds one logged change, ChangeControlChangeList is a collection of them,
 * and ChangeControlSearchFilter gathers optional search criteria. None of these types runs a query
 * or checks a value; they only carry data between callers.
 */
using System;
namespace WeltaRiaEditor
{
    public class ChangeControlChange
    {
        public DateTime ChangeDate { get; set; }
        public ChangeControlActions Action { get; set; }
        public ChangeControlObjectTypes ObjectType { get; set; }
        public int RecordID { get; set; }
        /// <summary>
        /// A second record key next to RecordID; neither is checked or linked to the other here.
        /// </summary>
        public int RecordID2 { get; set; }
        public string FENMEROUserName { get; set; }
        public Guid FENMEROUserID { get; set; }
        public string WindowsUserName { get; set; }
        public string WindowsMachineName { get; set; }
        public string ProjectName { get; set; }
        public string Comments { get; set; }
        public string Details { get; set; }
    }

    /// <summary>
    /// Built on Collection&lt;T&gt; rather than List&lt;T&gt;, so it offers the overridable
    /// InsertItem and RemoveItem hooks but not List methods such as Sort or FindAll.
    /// </summary>
    public class ChangeControlChangeList : System.Collections.ObjectModel.Collection<ChangeControlChange> {}

    public class ChangeControlSearchFilter
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public ChangeControlSearchFilter()
        {
            // defaults
            this.StartDate = DateTime.MinValue;
            // DateTime cannot be null, so MinValue is the only marker this type offers for an
            // unset start or end date; these assignments match the runtime defaults and only make
            // them explicit.
            this.EndDate = DateTime.MinValue;
            // Zero is the unset object type, since the field is a plain int.
            this.ObjectTypeID = 0;
            this.ProjectName = null;
            this.UserName = null;
            this.MachineName = null;
            this.Details = null;
            this.Comments = null;
            // RecordID is nullable, unlike ObjectTypeID, so "no record filter" is null here and a
            // RecordID of 0 remains a real value.
            this.RecordID = null;
        }

        /// <summary>
        /// StartDate
        /// </summary>
        public DateTime StartDate { get; set; }

        /// <summary>
        /// EndDate
        /// </summary>
        public DateTime EndDate { get; set; }

        /// <summary>
        /// ObjectTypeID
        /// </summary>
        public int ObjectTypeID { get; set; }

        /// <summary>
        /// ProjectName
        /// </summary>
        public string ProjectName { get; set; }

        /// <summary>
        /// UserName
        /// </summary>
        public string UserName { get; set; }

        /// <summary>
        /// MachineName
        /// </summary>
        public string MachineName { get; set; }

        /// <summary>
        /// Details
        /// </summary>
        public string Details { get; set; }

        /// <summary>
        /// Comments
        /// </summary>
        public string Comments { get; set; }

        /// <summary>
        /// RecordID
        /// </summary>
        public int? RecordID { get; set; }
    }
}
