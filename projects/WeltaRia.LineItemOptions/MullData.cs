/*
 * Holds one mull's values as plain settable properties with no logic; neighbouring windows are
 * referenced by number rather than by object, and unset members stay at their defaults of zero,
 * null or Guid.Empty.
 */
using System;
using WeltaRia.WebCommon;

namespace WeltaRia.LineItemOptions
{
    /// <summary>One mull read from the unit configuration, with the windows on each side of it.</summary>
    public class MullData
    {
        public int Number { get; set; }
        public Guid ID { get; set; }
        public int WindowSetNumber { get; set; }
        /// <summary>
        /// WindowSetID is an int, unlike the Guid ID, so the two identifiers are not
        /// interchangeable.
        /// </summary>
        public int WindowSetID { get; set; }
        public double Value { get; set; }
        public int Type { get; set; }
        public int Orientation { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
        public string Name { get; set; }
        public string CurrentAnswerID { get; set; }
        public string SelectedMullOption { get; set; }
        public string VisualIndicator { get; set; }
        public int LeftWindowNumber { get; set; }
        public int RightWindowNumber { get; set; }
        public int TopWindowNumber { get; set; }
        public int BottomWindowNumber { get; set; }
        public BrandedParadigmPlusDatabaseInfo NeededBrandedPPDBInfo { get; set; }
    }
}
