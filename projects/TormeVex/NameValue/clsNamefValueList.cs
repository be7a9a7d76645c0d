using System;

namespace TormeVex.NameValue
{
    /// <summary>A list of named float values, also found by name.</summary>
    [Serializable]
    public class clsNamefValueList : AWTSBinarySerializationList<clsNamefValue>
    {
        private const short m_iBinarySerializeVersion = 1;

        protected override short BinarySerializeVersion
        {
            get { return m_iBinarySerializeVersion; }
        }

        protected override Type ChildObjectType
        {
            get { return typeof(clsNamefValue); }
        }

        /// <summary>The first item with that name, or null; setting replaces it, or adds the value when none has the name.</summary>
        public clsNamefValue this[string name]
        {
            get
            {
                int index = FindIndex(item => item.Name == name);
                return index < 0 ? null : this[index];
            }
            set
            {
                int index = FindIndex(item => item.Name == name);
                if (index < 0)
                {
                    Add(value);
                }
                else
                {
                    this[index] = value;
                }
            }
        }
    }
}
