/*
 * Plain data holders for extra per-question fields: QuestionExtraValue stores one named value for
 * a question, QuestionExtraValueList filters those values by question and compares two lists item
 * by item, and QuestionExtraField with QuestionExtraFieldValue describes a field's name, whether
 * it is required, and its ordered choices. Every setter here only stores the new value when it
 * differs and records no change state, so callers must work out for themselves what needs saving.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace WeltaRiaEditor
{
    /// <summary>
    /// One value for a named extra field of a question; the question can be given by its Guid in
    /// QuestionID, by its int in QuestionIntID, or both.
    /// </summary>
    public class QuestionExtraValue 
    {
        private int m_iID;
        private Guid m_gQuestionID;
        private string m_sFieldName;
        private string m_sValue;
        private QuestionExtraFieldType m_eFieldType;

        public int QuestionIntID
        {
            get;
            set;
        }

        public Guid QuestionID
        {
            get
            {
                return m_gQuestionID;
            }
            set
            {
                if (m_gQuestionID != value)
                {
                    m_gQuestionID = value;
                }
            }
        }

        public int ID
        {
            get
            {
                return m_iID;
            }
            set
            {
                if (m_iID != value)
                {
                    m_iID = value;
                }
            }
        }

        public string FieldName
        {
            get
            {
                return m_sFieldName;
            }
            set
            {
                if (m_sFieldName != value)
                {
                    m_sFieldName = value;
                }
            }
        }

        public string Value
        {
            get
            {
                return m_sValue;
            }
            set
            {
                if (m_sValue != value)
                {
                    m_sValue = value;
                }
            }
        }

        public QuestionExtraFieldType FieldType
        {
            get
            {
                return m_eFieldType;
            }
            set
            {
                if (m_eFieldType != value)
                {
                    m_eFieldType = value;
                }
            }
        }

        /// <summary>
        /// FieldName and Value start as empty strings rather than null, because Equals calls Equals
        /// on this instance's FieldName and Value and so needs both to be non-null. FieldType is
        /// left at its enum default.
        /// </summary>
        public QuestionExtraValue()
        {
            m_iID = 0;
            m_gQuestionID = Guid.Empty;
            m_sFieldName = string.Empty;
            m_sValue = string.Empty;
            this.QuestionIntID = 0;
        }

        /// <summary>
        /// Two values are equal only when ID, QuestionIntID, QuestionID, FieldName, Value and
        /// FieldType all match. The string checks are ordinal and case-sensitive, so "Size" and
        /// "size" differ. The argument's own strings may be null, which simply gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            QuestionExtraValue value = obj as QuestionExtraValue;
            if (value == null)
            {
                return false;
            }

            //Id
            if (this.ID == value.ID)
            {
                //QuestionIntID
                if(this.QuestionIntID.Equals(value.QuestionIntID))
                {
                    //QuestionID
                    if (this.QuestionID.Equals(value.QuestionID))
                    {
                        //FieldName
                        if (this.FieldName.Equals(value.FieldName))
                        {
                            //Value
                            if (this.Value.Equals(value.Value))
                            {
                                //FieldType
                                if(this.FieldType == value.FieldType)
                                { 
                                    return true;
                                }
                            }
                        }
                    }
                }
            }

            return false;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

    /// <summary>
    /// A list of extra values that can be filtered by question and compared with another list of
    /// the same type.
    /// </summary>
    public class QuestionExtraValueList : List<QuestionExtraValue>
    {

        #region Method overrides

        #region Constructors
        public QuestionExtraValueList() : base() { }
        public QuestionExtraValueList(int capacity) : base(capacity) { }
        public QuestionExtraValueList(IEnumerable<QuestionExtraValue> collection) : base(collection) { }

        #region subsetByQuestion
        /// <summary>
        /// Returns a new list holding the same QuestionExtraValue objects whose QuestionIntID
        /// matches; it is empty when none match, and the source list is left unchanged.
        /// </summary>
        public QuestionExtraValueList SubsetByQuestion(int questionIntID)
        {
            QuestionExtraValueList list = new QuestionExtraValueList();
            foreach (QuestionExtraValue extraValue in this)
            {
                if (extraValue.QuestionIntID == questionIntID)
                    list.Add(extraValue);
            }
            return list;
        }

        /// <summary>
        /// Same as the int overload, but matches on the Guid QuestionID.
        /// </summary>
        public QuestionExtraValueList SubsetByQuestion(Guid QuestionID)
        {
            QuestionExtraValueList list = new QuestionExtraValueList();
            foreach (QuestionExtraValue extraValue in this)
            {
                if (extraValue.QuestionID == QuestionID)
                {
                    list.Add(extraValue);
                }
            }
            return list;
        }
        #endregion

        #endregion

        /// <summary>
        /// Lists are equal only when they have the same count and each position holds an equal
        /// value, so order matters: [A, B] and [B, A] are unequal. Two empty lists are equal, and
        /// an argument that is not a QuestionExtraValueList gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            bool equal = true;
            QuestionExtraValueList list = obj as QuestionExtraValueList;
            if (list == null)
            {
                return false;
            }

            //Count
            if (this.Count != list.Count)
            {
                equal = false;
            }

            //Check Each
            if (equal)
            {
                for (int index = 0; index < this.Count; index++)
                {
                    // Stops at the first position that differs, since one mismatch already decides
                    // the result.
                    if (!this[index].Equals(list[index]))
                    {
                        equal = false;
                        break;
                    }
                }
            }

            return equal;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #endregion
    }

    /// <summary>
    /// Definition of an extra field: its ID, its name, whether it must be filled in, and the list
    /// of values it allows.
    /// </summary>
    public class QuestionExtraField
    {
        private int m_iID;
        private string m_sName;
        private List<QuestionExtraFieldValue> m_lValues;
        private bool m_bRequired;

        public int ID
        {
            get
            {
                return m_iID;
            }
            set
            {
                if (m_iID != value)
                {
                    m_iID = value;
                }
            }
        }

        public string Name
        {
            get
            {
                return m_sName;
            }
            set
            {
                if (m_sName != value)
                {
                    m_sName = value;
                }
            }
        }

        public List<QuestionExtraFieldValue> Values
        {
            get
            {
                return m_lValues;
            }
            set
            {
                // Replaces the list reference itself, so the new list is shared with the caller,
                // and null is accepted.
                if (m_lValues != value)
                {
                    m_lValues = value;
                }
            }
        }

        public bool Required
        {
            get
            {
                return m_bRequired;
            }
            set
            {
                if (m_bRequired != value)
                {
                    m_bRequired = value;
                }
            }
        }

        /// <summary>
        /// A new field is required by default and starts with an empty list of values rather than
        /// null, so callers can add to Values at once.
        /// </summary>
        public QuestionExtraField()
        {
            m_iID = 0;
            m_sName = string.Empty;
            m_lValues = new List<QuestionExtraFieldValue>();
            m_bRequired = true;
        }
    }

    /// <summary>
    /// One allowed value of an extra field, with an Order number that callers can use to arrange
    /// the choices.
    /// </summary>
    public class QuestionExtraFieldValue
    {
        private Int32 m_iOrder;
        private String m_sValue;

        public Int32 Order
        {
            get
            {
                return m_iOrder;
            }
            set
            {
                if (m_iOrder != value)
                    m_iOrder = value;
            }
        }

        public String Value
        {
            get
            {
                return m_sValue;
            }
            set
            {
                if (m_sValue != value)
                    m_sValue = value;
            }
        }

        /// <summary>
        /// Order starts at 0 and Value at an empty string, so an unset value is never null.
        /// </summary>
        public QuestionExtraFieldValue()
        {
            m_iOrder = 0;
            m_sValue = String.Empty;
        }
    }
}
