using System;
using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A windowset of a window group: its windows and the wrappings that cover it.</summary>
    public partial class AWindowset : AVSAObject, TormeVex.ProductGroups.ProductGroupInterface
    {
        public int WSID { get; set; }

        public WindowList Windows { get; private set; } = new WindowList();

        public List<AVSAWrapping> ParentWrapping { get; private set; } = new List<AVSAWrapping>();

        public Guid ID { get; set; } = Guid.NewGuid();

        public string Moniker { get; set; }

        public string Name { get; set; }

        public string DisplayName { get; set; }

        public DimensionList Dimensions { get; set; } = new DimensionList();

        public QuestionList LayoutQuestions { get; set; } = new QuestionList();

        public WindowObjectTypes ObjectType { get; set; }

        public int SeriesID { get; set; }

        public string SeriesName { get; set; }

        public ProductTypes ProductType { get; set; }

        public ProductTypes BaseProductType { get; set; }

        public WindowTypes Shape { get; set; }

        public ProductConfigurations ProductConfiguration { get; set; }

        public SystemSettingList SystemSettings { get; set; }

        public FlankerCallSizeAvailability FlankerCallSizeAvailability { get; set; }

        public int TreeID { get; set; }

        public int[] TreeParentIDs { get; set; }

        public int TokenID { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public TormeVex.ProductGroups.FilteringTypes FilterType { get; set; }

        public virtual FacingTypes Facing { get; set; }

        public virtual AnsweredBy FacingAnsweredBy { get; set; }

        public bool Stackable { get; set; }

        public bool KeepGrowVisible { get; set; }

        public virtual bool AllowCenterStack { get; set; }

        public ZALDETIAArrayList3 Standards { get; set; }

        public int AssociatedWID { get; set; }

        public bool MullsDefineStandard { get; set; }

        public GrilleQuestionGroup GrilleQuestionGroup { get; set; }

        public virtual void InitDatabaseObjects()
        {
        }

        /// <summary>Sets up the window set once it is loaded: the brand's window set set-up (PK 205) runs before and after; a PK class adds its own.</summary>
        public virtual void InitializeWrap()
        {
            LibraryObject?.RunWindowsetInitialSetup("BeforeWindowSetInitialize", this);
            LibraryObject?.RunWindowsetInitialSetup("AfterWindowSetInitialize", this);
        }

        public virtual AWindowset Clone()
        {
            return Clone(DataAccess);
        }

        public AWindowGroup ParentWindowGroup { get; set; }

        public string GroupName { get; set; }

        /// <summary>
        /// A copy of the window set for another data access, with answers, units, mulls and commons of
        /// its own: the data access caches a copy of a set it read and hands out copies of it, so that
        /// no set changes another (WeltaRia.Data).
        /// </summary>
        public virtual AWindowset Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AWindowset copy = (AWindowset)MemberwiseClone();
            copy.DataAccess = dataAccess;
            copy.Windows = new WindowList();
            copy.Windows.AddRange(Windows);
            copy.ParentWrapping = new List<AVSAWrapping>(ParentWrapping);
            copy.ParentCommon = new List<AVSACommon>(ParentCommon);
            copy.Dimensions = Dimensions?.Clone();
            copy.TipToTipDimensions = TipToTipDimensions?.Clone();
            copy.LayoutQuestions = (QuestionList)LayoutQuestions?.Clone();
            copy.mulls = new MullList(mulls);
            copy.LeftMulls = new MullList(LeftMulls);
            copy.RightMulls = new MullList(RightMulls);
            copy.TopMulls = new MullList(TopMulls);
            copy.BottomMulls = new MullList(BottomMulls);
            return copy;
        }

        // The window set's place in the drawing, in inches.
        public float StartX { get; set; }
        public float StartY { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public int NumberWide { get; set; }
        public int NumberHigh { get; set; }
        public bool GrowSize { get; set; }
        public bool AlwaysMirrorMulls { get; set; }
        public int BackendID { get; set; }
        public string ShortDescription { get; set; }

        /// <summary>The commons (line items) the window set's units are priced in.</summary>
        public List<AVSACommon> ParentCommon { get; set; } = new List<AVSACommon>();

        /// <summary>The mulls between the window set's units, and those on each side of it.</summary>
        public MullList mulls { get; set; } = new MullList();
        public MullList LeftMulls { get; set; } = new MullList();
        public MullList RightMulls { get; set; } = new MullList();
        public MullList TopMulls { get; set; } = new MullList();
        public MullList BottomMulls { get; set; } = new MullList();

        public Mull LeftMull { get { return LeftMulls.Count > 0 ? LeftMulls[0] : null; } }
        public Mull RightMull { get { return RightMulls.Count > 0 ? RightMulls[0] : null; } }
        public Mull TopMull { get { return TopMulls.Count > 0 ? TopMulls[0] : null; } }
        public Mull BottomMull { get { return BottomMulls.Count > 0 ? BottomMulls[0] : null; } }

        /// <summary>The units by row and column: the window set's units at their grid positions, in the order of Windows.</summary>
        public WindowGrid WindowsGrid
        {
            get
            {
                WindowGrid grid = new WindowGrid();
                foreach (AWindow window in Windows)
                    foreach (GridPosition position in window.GridPositions)
                        grid.SetWindow(position, window);
                return grid;
            }
        }

        /// <summary>The sub-units of all the window set's units.</summary>
        public WindowList SubUnits
        {
            get
            {
                WindowList subUnits = new WindowList();
                foreach (AWindow window in Windows)
                    subUnits.AddRange(window.SubUnits);
                return subUnits;
            }
        }

        /// <summary>The window set's advanced drawing parametric (a PK library object), when it has one.</summary>
        public object ADP { get; set; }

        public void SetDimensionValue(string Name, float Value)
        {
            Dimensions.SetDimensionValue(Name, Value);
        }
    }
}
