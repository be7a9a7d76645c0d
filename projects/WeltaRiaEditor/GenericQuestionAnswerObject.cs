/*
 * Defines a serializable question or answer item that carries a Guid, an int ID, two names and a
 * float, plus a list type that deep-copies itself and looks items up by either ID. The
 * parameterless constructor fills in the marker values (empty Guid, empty strings, float.Epsilon)
 * that IsEmpty tests for, so a default-built item counts as empty until a field changes. Items
 * sort by display name, then Guid, then int ID.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    [Serializable]
    public class GenericQuestionAnswerObject : IComparable
    {
        public int IntID { get; set; }

        public Guid ID { get; set; }

        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public float FloatValue { get; set; }

        /// <summary>
        /// With float.Epsilon as the unset marker, a FloatValue of 0 makes IsEmpty false; IntID is
        /// left at 0 because neither constructor sets it.
        /// </summary>
        public GenericQuestionAnswerObject() : this(Guid.Empty,string.Empty,string.Empty,float.Epsilon)
        {
        }

        public GenericQuestionAnswerObject(Guid gID, string sBackendName, string sDisplayName, float fFloatValue)
        {
            BackendName  = sBackendName;
            DisplayName = sDisplayName;
            ID = gID;
            FloatValue = fFloatValue;
        }


        /// <summary>
        /// Builds through the parameterless constructor, then overwrites all five properties, so
        /// the copy shares nothing with the source but immutable strings.
        /// </summary>
        public GenericQuestionAnswerObject Clone()
        {
            return new GenericQuestionAnswerObject()
                       {
                           BackendName = this.BackendName,
                           DisplayName = this.DisplayName,
                           ID = this.ID,
                           IntID = this.IntID,
                           FloatValue = this.FloatValue
                       };
        }

        public int CompareTo(object obj)
        {
            // Starting at 1 means null or an object of another type sorts before this one.
            int iRetval = 1;
            if (obj != null && obj is GenericQuestionAnswerObject)
            {
                GenericQuestionAnswerObject tGqAobject = (GenericQuestionAnswerObject)obj;
                // Requires this item's DisplayName to be non-null; for example, "Apple" against
                // "Birch" gives a negative result and the Guid is never consulted.
                iRetval = this.DisplayName.CompareTo(tGqAobject.DisplayName);
                if (iRetval == 0)
                {
                    iRetval = this.ID.CompareTo(tGqAobject.ID);
                    if (iRetval == 0)
                    {
                        iRetval = this.IntID.CompareTo(tGqAobject.IntID);
                    }
                }
            }
            return iRetval;
        }

        public bool IsEmpty()
        {
            // True only when all five fields hold the parameterless constructor's values, so an
            // item built with the four-argument constructor from Guid.Empty, empty names and
            // float.Epsilon is empty as well.
            return (string.IsNullOrEmpty(this.BackendName) &&
                    string.IsNullOrEmpty(this.DisplayName) &&
                    this.FloatValue.Equals(float.Epsilon) &&
                    this.ID.Equals(Guid.Empty) &&
                    this.IntID.Equals(0));
        }

        public override string ToString()
        {
            return DisplayName;
        }
    }

    public class GenericQuestionAnswerObjectList : List<GenericQuestionAnswerObject>
    {
        public GenericQuestionAnswerObjectList()
        {
        }

        public GenericQuestionAnswerObjectList(int capacity) : base(capacity)
        {
        }

        public GenericQuestionAnswerObjectList(IEnumerable<GenericQuestionAnswerObject> collection) : base(collection) {}

        public GenericQuestionAnswerObjectList Clone()
        {
            // Each item is cloned, so editing an item in the new list leaves this list's items
            // unchanged.
            return new GenericQuestionAnswerObjectList(this.Select(item => item.Clone()));
        }

        public bool ContainsID(Guid ID)
        {
            return this.Any(item => item.ID.Equals(ID));
            
        }

        public GenericQuestionAnswerObject GetByID(Guid ID)
        {
            // Returns the first item with that Guid or null; later duplicates are never reached.
            return this.FirstOrDefault(item => item.ID.Equals(ID));
        }

        public bool ContainsIntID(int intID)
        {
            // Items whose IntID was never set all hold 0, so looking up 0 matches any of them.
            return this.Any(item => item.IntID.Equals(intID));
        }

        public GenericQuestionAnswerObject GetByIntID(int intID)
        {
            return this.FirstOrDefault(item => item.IntID.Equals(intID));
        }      
    }
}
