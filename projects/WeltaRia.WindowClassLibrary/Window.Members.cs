/*
 * Maps the field names that the window's loader and serializer use onto the model. Most private
 * properties forward both ways to an AWindow member, so writing the field writes the model. Plain
 * fields hold values that only this class keeps, and bStickyWidth and bAllwaysMirror back the
 * StickyWidth and AllwaysMirror overrides. Two helpers report whether there is an applied image or
 * any glass grille data.
 */
using System;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// The window's main part as Window.Serialization names it: its fields stand for
    /// the model's members under the names it reads, and the values no model member holds.
    /// </summary>
    public partial class Window
    {
        /// <summary>The name the serialization gives the window's place ("no place" is NotSpecified).</summary>
        private new static class WindowLocation
        {
            /// <summary>
            /// Because it is declared new, this class hides the inherited WindowLocation inside
            /// Window. The loader's WindowLocation.Null resolves here, and the property itself must
            /// be reached as base.WindowLocation.
            /// </summary>
            public const StandardWindowLocations Null = StandardWindowLocations.NotSpecified;
        }

        private Guid gID { get { return ID; } set { ID = value; } }
        /// <summary>
        /// Unlike gID, which forwards to ID, the backend ID is a plain field that only this object
        /// holds.
        /// </summary>
        private Guid gBackendID;
        private AVSALibrary libraryobject { get { return LibraryObject; } }
        private QuestionGroupList questionGroups { get { return QuestionGroups; } }
        /// <summary>
        /// When Dimensions is null on a read, an empty list is created and stored on the model, so
        /// this getter never returns null.
        /// </summary>
        private DimensionList dimensions { get { return Dimensions ?? (Dimensions = new DimensionList()); } }
        private AGrilleApp grilleapp { get { return Grilleapp; } }
        private AGrillePattern grillepattern { get { return Grillepattern; } }
        private WindowTemplates m_CurrentTemplates { get { return CurrentTemplates; } }
        private bool m_LoadedFromTemplate;
        private ProductTypes m_iProductType { get { return ProductType; } set { ProductType = value; } }
        private ProductTypes m_iBaseProductType { get { return BaseProductType; } set { BaseProductType = value; } }
        private ProductConfigurations m_iProductConfiguration { get { return ProductConfiguration; } set { ProductConfiguration = value; } }
        private SubUnitTypes m_iSubUnitType { get { return SubUnitType; } set { SubUnitType = value; } }
        private WindowTypes m_iShape { get { return Shape; } set { Shape = value; } }
        private int m_iSeriesID { get { return SeriesID; } set { SeriesID = value; } }
        private StandardWindowLocations m_iLocation { get { return base.WindowLocation; } set { base.WindowLocation = value; } }
        private FacingTypes facing { get { return Facing; } set { Facing = value; } }
        private string m_sSubUnitName { get { return SubUnitName; } set { SubUnitName = value; } }
        private string sShortDescription { get { return ShortDescription; } set { ShortDescription = value; } }
        private string sLongDescription;
        private string sProductLine;
        private bool m_SubUnitShownSeparate;
        private bool bStickyWidth;
        private bool bWrapUnitSeparately;
        private bool bShowStartXInDec;
        private bool bShowFacing;
        private bool bAllwaysMirror;
        private int assemblyType;
        private float fStartX { get { return StartX; } set { StartX = value; } }
        private float fStartY { get { return StartY; } set { StartY = value; } }
        /// <summary>
        /// These list getters only read. A load that replaces a list must assign the public
        /// property, as the gridpositions read does.
        /// </summary>
        private GridPositionList gridpositions { get { return GridPositions; } }
        private MullList leftmulls { get { return LeftMulls; } }
        private MullList rightmulls { get { return RightMulls; } }
        private MullList topmulls { get { return TopMulls; } }
        private MullList bottommulls { get { return BottomMulls; } }
        private SubUnitList m_SubUnits { get { return SubUnits; } }
        private AStainedGlass oStainedGlass;

        public override AnsweredBy GrilleAppAnsweredBy { get; set; } = AnsweredBy.None;
        public bool Custom { get; set; }
        public bool IsStandard { get; set; }
        public bool CustomMulling { get; set; }
        public string CustomUnitType { get; set; }
        public bool ApplyImageQuestionVisible { get; set; }
        public string AppliedImagePath { get; set; } = string.Empty;

        /// <summary>The image applied to the unit, as its serialized text.</summary>
        public string AppliedImage { get; set; }

        /// <summary>
        /// The ref argument receives AppliedImage even when the result is false, so after a false
        /// return it holds null or an empty string.
        /// </summary>
        private bool GetAppliedImageSerialization(ref string serializedimage)
        {
            serializedimage = AppliedImage;
            return !string.IsNullOrEmpty(serializedimage);
        }

        /// <summary>Whether any glass of the window holds grille bars of its own.</summary>
        private bool HaveGlassGrilleData()
        {
            // This is false when the window has no glass, and true as soon as one item has at
            // least one grille bar.
            return glass.Exists(g => g.GrilleBars.Count > 0);
        }
    }
}
