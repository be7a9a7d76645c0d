/*
 * Holds a window's dimension group settings and copies them with Clone.
 */
namespace WeltaRia
{
    /// <summary>A window's dimension group.</summary>
    public class DimensionGroup
    {

        public string BackendName { get; set; }

        public ExpandedState CurrentState { get; set; }

        public string DisplayName { get; set; }

        public int GroupID { get; set; }

        public int GroupOrder { get; set; }

        /// <summary>
        /// Shallow copy; every property is a string, int or enum, so changing the copy leaves this
        /// group as it was.
        /// </summary>
        public DimensionGroup Clone()
        {
            return (DimensionGroup)MemberwiseClone();
        }
    }
}
