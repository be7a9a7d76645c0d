/*
 * Holds one wrapping question group's display and ordering data; Clone makes a memberwise shallow
 * copy, so reference-typed properties are shared rather than duplicated.
 */
namespace WeltaRia
{
    /// <summary>A wrapping question group of a window.</summary>
    [System.Serializable]
    public class WrappingQAGroup
    {

        public string BackendName { get; set; }

        public ExpandedState CurrentState { get; set; }

        public int GroupID { get; set; }

        public string DisplayName { get; set; }

        public int GroupOrder { get; set; }

        public WrappingQAGroup Clone()
        {
            return (WrappingQAGroup)MemberwiseClone();
        }
    }
}
