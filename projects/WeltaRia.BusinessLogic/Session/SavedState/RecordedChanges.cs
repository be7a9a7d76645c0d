using System;
using WeltaRia.WebCommon;

namespace WeltaRia.BusinessLogic.SavedState
{
    /// <summary>
    /// The user's steps in a configuration session, in the order they were made: saved with the
    /// session's state and replayed, one by one, to restore it.
    /// </summary>
    public class RecordedChanges : AWTSWebServicesCommonBinarySerializationList<RecordedChange>
    {
        protected override short BinarySerializeVersion { get { return 1; } }

        protected override Type ChildObjectType { get { return typeof(RecordedChange); } }

        /// <summary>As the list's own reading, but a step is only made through its factories, so
        /// the empty one to read into is made through its private constructor.</summary>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            if (reader.ReadOptimizedInt16() != BinarySerializeVersion)
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            int count = reader.ReadOptimizedInt32();
            for (int i = 0; i < count; i++)
            {
                var change = (RecordedChange)Activator.CreateInstance(ChildObjectType, true);
                change.LoadBinarySerialization(reader);
                Add(change);
            }
            if (!CalledFromParent)
                reader.Close();
        }
    }
}
