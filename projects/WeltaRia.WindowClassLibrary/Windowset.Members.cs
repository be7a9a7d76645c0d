/*
 * Holds the window set's own state in private fields, plus private properties that read or write
 * its public members under other names, so the rest of the class can use either. Several of these
 * properties build a new list on each read: layoutQuestions and dimensions copy into a fresh
 * ZALDETIAArrayList3, and vmulls filters mulls down to the vertical ones. Adding to or removing
 * from those lists leaves the source collections unchanged. GetMirroredMull uses vmulls to pair a
 * mull with its counterpart counted from the far end. The file also declares where a set's
 * configuration came from, and a name-to-value dictionary of product-list choices that writes
 * itself into a caller's XML writer.
 */
using System;
using System.Linq;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// The window set's main part as the class's other pieces name it: its fields stand for the model's
    /// members under the names they read, and the values no model member holds.
    /// </summary>
    public partial class Windowset
    {
        /// <summary>
        /// Reads and writes WSID, so the serialized wsid element and GetIdentifierForWindowSetList
        /// report the same number.
        /// </summary>
        private int wsid { get { return WSID; } set { WSID = value; } }
        private FacingTypes facing;
        private bool bAllowCenterStack;
        private bool bCenterStacked;
        private Range stackrange;
        private StackingTypes stacktype;
        private bool bShowStartXInDec;
        private bool bShowStartYInDec;
        /// <summary>
        /// Starts as an empty list, and GridPositions returns this same instance until a new list
        /// is assigned.
        /// </summary>
        private GridPositionList gridpositions = new GridPositionList();
        /// <summary>
        /// While true, the width and answer overloads of SetVerticalMull skip FillWindowsWrap and
        /// group recalculation. The two type-only overloads lay out regardless.
        /// </summary>
        private bool bLoadingWindowset;
        private Guid m_gBackendID;
        private string m_sGroupName { get { return GroupName; } set { GroupName = value; } }
        private int m_iTreeID { get { return TreeID; } set { TreeID = value; } }
        private bool bXOffSetOverRide;
        private bool bYOffSetOverRide;
        private AWindowset oXOffSetRef;
        private bool bOverrideStandard;
        private string sOverriddenStandardName;
        /// <summary>
        /// Backs AutoCalculateWindowStartY, which is on for a new set.
        /// </summary>
        private bool bAutoCalculateWindowStartY = true;
        private bool bCustomMullsAdded;
        /// <summary>
        /// TipToTipVisible is false only when this reads None.
        /// </summary>
        private TipToTipTypes eTipToTipType { get { return TipToTipType; } set { TipToTipType = value; } }

        /// <summary>The set's grid of windows: its windows in grid order.</summary>
        private AWindowset grid { get { return this; } }

        private AVSALibrary libraryobject { get { return LibraryObject; } }

        private AWindowGroup oParentWindowGroup { get { return ParentWindowGroup; } }

        /// <summary>
        /// Returns the same config object as m_oParadigmPlusAppConfig. Facing and the serialization
        /// methods read it under this name.
        /// </summary>
        private ParadigmPlusAppConfig m_oSeldaVexAppConfig { get { return ParadigmPlusAppConfig; } }

        private ParadigmPlusAppConfig m_oParadigmPlusAppConfig { get { return ParadigmPlusAppConfig; } }

        private ZALDETIAArrayList3 layoutQuestions { get { return ToArrayList(LayoutQuestions); } }

        private ZALDETIAArrayList3 dimensions { get { return ToArrayList(Dimensions); } }

        /// <summary>
        /// Copies the items into a new list on each call, which is how layoutQuestions and
        /// dimensions hand out lists that callers can change.
        /// </summary>
        internal static ZALDETIAArrayList3 ToArrayList(System.Collections.ICollection items)
        {
            ZALDETIAArrayList3 list = new ZALDETIAArrayList3();
            list.AddRange(items);
            return list;
        }

        private MullList leftmulls { get { return LeftMulls; } }

        private MullList rightmulls { get { return RightMulls; } }

        private WindowList m_SubUnits { get { return SubUnits; } }

        /// <summary>The set's vertical mulls, between its columns.</summary>
        private MullList vmulls
        {
            get
            {
                MullList list = new MullList();
                // Where keeps the order of mulls, and GetMirroredMull depends on that order when
                // it counts from the far end.
                list.AddRange(mulls.Where(m => m.Orientation == MullOrientations.Vertical));
                return list;
            }
        }

        public bool IsStandard { get; set; }
        public AssessmentOfSource SourceAssessment { get; set; }
        public ProductListSelections ProductListSelections { get; set; }

        /// <summary>The standard the set was matched to (empty when none).</summary>
        public Guid StandardID { get; set; }

        public Guid GetStandardID()
        {
            return StandardID;
        }
        public override bool HideAlignedWithMull { get; set; }
        public bool HideCommonFrameMull { get; set; }
        public bool AutoCalculateWindowStartY { get { return bAutoCalculateWindowStartY; } set { bAutoCalculateWindowStartY = value; } }
        public override string VisualIndicator { get; set; }
        /// <summary>
        /// Starts as an empty list rather than null.
        /// </summary>
        public override DimensionList TipToTipDimensions { get; set; } = new DimensionList();

        /// <summary>Whether any tip-to-tip measurement is offered.</summary>
        public override bool TipToTipVisible { get { return eTipToTipType != TipToTipTypes.None; } }

        private bool bTipToTipMasonryVisible { get { return TipToTipMasonryVisible; } set { TipToTipMasonryVisible = value; } }
        private bool bTipToTipBrickMouldVisible { get { return TipToTipBrickMouldVisible; } set { TipToTipBrickMouldVisible = value; } }
        private bool bTipToTipSashOpeningVisible { get { return TipToTipSashOpeningVisible; } set { TipToTipSashOpeningVisible = value; } }
        private bool bTipToTipGlassVisible { get { return TipToTipGlassVisible; } set { TipToTipGlassVisible = value; } }
        private bool bTipToTipInsideJambVisible { get { return TipToTipInsideJambVisible; } set { TipToTipInsideJambVisible = value; } }
        private bool bTipToTipROVisible { get { return TipToTipROVisible; } set { TipToTipROVisible = value; } }
        private bool bTipToTipScreenVisible { get { return TipToTipScreenVisible; } set { TipToTipScreenVisible = value; } }
        private bool bTipToTipGrilleVisible { get { return TipToTipGrilleVisible; } set { TipToTipGrilleVisible = value; } }
        private bool bTipToTipUpperSashOnlyVisible { get { return TipToTipUpperSashOnlyVisible; } set { TipToTipUpperSashOnlyVisible = value; } }
        private bool bTipToTipLowerSashOnlyVisible { get { return TipToTipLowerSashOnlyVisible; } set { TipToTipLowerSashOnlyVisible = value; } }

        /// <summary>The mull at the mirrored place: the n-th vertical mull from the other side.</summary>
        private Mull GetMirroredMull(Guid MullID)
        {
            // vmulls builds a new list on each read, so it is read once here and both the index
            // search and the lookup use the same list.
            MullList list = vmulls;
            int index = list.FindIndex(m => m.MullID == MullID);
            // With four vertical mulls, index 0 pairs with 3 and 1 with 2. With three, the middle
            // mull (index 1) is its own mirror. An unknown ID gives null, and the SetVerticalMull
            // overloads then skip the mirror.
            return index < 0 ? null : list[list.Count - 1 - index];
        }
    }

    /// <summary>Where a window set's configuration came from.</summary>
    public enum AssessmentOfSource
    {
        /// <summary>
        /// As the first member, Undetermined is the value an unset field of this type holds.
        /// </summary>
        Undetermined,
        User,
        Standard,
        Imported
    }

    /// <summary>The product-list choices a window set was made from: each list's chosen tile.</summary>
    public class ProductListSelections : System.Collections.Generic.Dictionary<string, string>
    {
        /// <summary>
        /// Writes one selection element per entry, with Name from the key and Value from the value,
        /// straight into the caller's writer. It opens no wrapping element and does not read
        /// SerParams, so the caller supplies any parent element. An empty dictionary writes
        /// nothing.
        /// </summary>
        public void GetSerialization(PKSerializationParams SerParams, System.Xml.XmlWriter writer)
        {
            foreach (var selection in this)
            {
                writer.WriteStartElement("selection");
                writer.WriteAttributeString("Name", selection.Key);
                writer.WriteAttributeString("Value", selection.Value);
                writer.WriteEndElement();
            }
        }
    }
}
