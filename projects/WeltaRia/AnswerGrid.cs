/*
 * Models the width-and-height grid used to pick a call size, and a product record passed to a
 * client program. A WindowCallSizeAnswer pairs a width Answer with a height Answer plus an egress
 * flag, and it is equal to another only when both answer IDs match. That lets it act as a key in
 * WindowCallSizeAnswerDictionary, which can list its distinct widths or heights sorted by numeric
 * value. WindowCallSizeAnswerComparer orders pairs by area, and AnswerGrid and AnswerGridCell hold
 * header text, rows of cells and image sizes for display. DiscreteProduct is a MarshalByRefObject
 * with settable product fields and a lease that never expires.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;

using ClassLibraryResource_Culture = WeltaRia.ClassLibraryResource.Strings;


namespace WeltaRia
{
    //Structures for capturing dimension lookup data where two dimensions are looked at together (e.g. Window Call Width and Height)
    //------------------------------------------

    /// <summary>
    /// A class to wrap two answers, because two answers are required for grids that use two dimensions
    /// (e.g. call width and call height) and represents one location in the grid with a width answer
    /// and a height answer
    /// </summary>
    public class WindowCallSizeAnswer : IEquatable<WindowCallSizeAnswer>
    {
        /// <summary>
        /// Set only by the constructor, so after construction it is never null.
        /// </summary>
        public Answer CallWidth
        {
            get; private set;
        }

        public Answer CallHeight
        {
            get; private set;
        }

        /// <summary>
        /// False when the two-argument constructor is used.
        /// </summary>
        public bool MeetsEgress
        {
            get; private set;
        }

        /// <summary>
        /// Chains to the full constructor with meetsEgress set to false.
        /// </summary>
        public WindowCallSizeAnswer(Answer callWidth, Answer callHeight)
            : this(callWidth, callHeight, false)
        {
        }

        public WindowCallSizeAnswer(Answer callWidth, Answer callHeight, bool meetsEgress)
        {
            CallWidth = callWidth;
            CallHeight = callHeight;
            MeetsEgress = meetsEgress;

            // Both answers are required. The properties are assigned first, but the exception
            // stops the half-built object from reaching the caller.
            if (CallWidth == null || CallHeight == null)
                throw new Exception(ClassLibraryResource_Culture.WindowCallSizeAnswerConstruction);
        }

        public string DisplayName
        {
            get
            {
                // The two display names are joined with no separator of their own, so any " x "
                // between them must already be in the answers' names. The egress indicator is
                // added only when MeetsEgress is true.
                return CallWidth.DisplayName + CallHeight.DisplayName + (MeetsEgress ? ClassLibraryResource_Culture.EgressIndicator : string.Empty);
            }
        }

        /// <summary>
        /// Equality test for call size answer pair
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public override bool Equals(object o)
        {
            // Casts and uses the typed overload for pairs. For null or any other type, the base
            // reference equality cannot match, so the result is false.
            if (o is WindowCallSizeAnswer)
                return Equals((WindowCallSizeAnswer)o);

            return base.Equals(o);
        }

        /// <summary>
        /// Equality test for call size answer pair
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(WindowCallSizeAnswer other)
        {
            // Compares only the width and height answer IDs; MeetsEgress and the display names are
            // ignored. So 36x12 with egress equals 36x12 without it, and the two collide as
            // dictionary keys.
            return CallWidth.ID == other.CallWidth.ID && CallHeight.ID == other.CallHeight.ID;
        }

        /// <summary>
        /// Hash code based on both the width and height answers of this call size answer
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Builds a key string such as "widthID|heightID" from the same two IDs that Equals
            // uses, so equal pairs always get equal hash codes.
            return (CallWidth.ID.ToString() + "|" + CallHeight.ID.ToString()).GetHashCode();
        }

        /// <summary>
        /// Return tostring override as class library resource string format: ie: 36 x 12(Egress)
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return this.DisplayName;
        }
    }

    /// <summary>
    /// Class object that holds record with AnswerID and dimension TargetValue
    /// </summary>
    public class DimensionAnswerTargetValue
    {
        /// <summary>
        /// Gets or sets Answer ID
        /// </summary>
        public Guid AnswerID;
        /// <summary>
        /// Gets or sets target value
        /// </summary>
        public float TargetValue;
    }

    /// <summary>
    /// Class object that holds a list of DimensionAnswerTargetValue objects
    /// </summary>
    public class DimensionAnswerTargetValueList : List<DimensionAnswerTargetValue>
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public DimensionAnswerTargetValueList()
            : base()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Capacity"></param>
        public DimensionAnswerTargetValueList(int Capacity)
            : base(Capacity)
        {
        }
    }

    /// <summary>
    /// Dictionary object that is used to store a pair of call size answers with individual answer sets
    /// </summary>
    public class WindowCallSizeAnswerDictionary : Dictionary<WindowCallSizeAnswer, WindowCallSizeAnswer>
    {
        /// <summary>
        /// Uses the default comparer, so keys are unique by their width and height answer ID pair,
        /// through the Equals and GetHashCode overrides above.
        /// </summary>
        public WindowCallSizeAnswerDictionary()
            : base()
        {
        }

        /// <summary>
        /// Reads only the keys and ignores the values. The HashSet keeps the first Answer seen for
        /// each width ID. For example, keys 24x36, 30x36 and 24x48 give the widths [24, 30].
        /// </summary>
        public List<Answer> GetUniqueCallWidthAnswers()
        {
            List<Answer> oList = new List<Answer>();

            HashSet<Guid> oDict = new HashSet<Guid>();
            foreach (WindowCallSizeAnswer oAns in this.Keys)
            {
                if (!oDict.Contains(oAns.CallWidth.ID))
                {
                    oList.Add(oAns.CallWidth);
                    oDict.Add(oAns.CallWidth.ID);
                }
            }

            // Sorts ascending by FloatValue. List.Sort is not stable, so widths with equal
            // FloatValue can come back in any order.
            oList.Sort(delegate(Answer a, Answer b) { return a.FloatValue.CompareTo(b.FloatValue); });

            return oList;
        }

        /// <summary>
        /// Same method as GetUniqueCallWidthAnswers, applied to the height answers. For example,
        /// keys 24x36, 30x36 and 24x48 give the heights [36, 48].
        /// </summary>
        public List<Answer> GetUniqueCallHeightAnswers()
        {
            List<Answer> oList = new List<Answer>();

            HashSet<Guid> oDict = new HashSet<Guid>();
            foreach (WindowCallSizeAnswer oAns in this.Keys)
            {
                if (!oDict.Contains(oAns.CallHeight.ID))
                {
                    oList.Add(oAns.CallHeight);
                    oDict.Add(oAns.CallHeight.ID);
                }
            }

            oList.Sort(delegate(Answer a, Answer b) { return a.FloatValue.CompareTo(b.FloatValue); });

            return oList;
        }


    }

    /// <summary>
    /// Comparer object that orders call size answers by their area
    /// </summary>
    public class WindowCallSizeAnswerComparer : IComparer<WindowCallSizeAnswer>
    {
        /// <summary>
        /// Method to indicate is if x is less that, equal to or greater than y
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public int Compare(WindowCallSizeAnswer x, WindowCallSizeAnswer y)
        {
            // Null pairs sort before any non-null pair, and two nulls are equal.
            if (x == null && y == null)
                return 0;
            else if (x == null && y != null)
                return -1;
            else if (x != null && y == null)
                return 1;

            // if width and height are undefined
            if (x.CallWidth == null && x.CallHeight == null && y.CallWidth == null && y.CallHeight == null)
                return 0;

            // A pair missing either dimension sorts before a pair that has at least one. The
            // constructor rejects null answers, so built instances always reach the area
            // comparison.
            if ((x.CallWidth == null || x.CallHeight == null) && (y.CallWidth != null || y.CallHeight != null))
                return -1;

            if ((x.CallWidth != null || x.CallHeight != null) && (y.CallWidth == null || y.CallHeight == null))
                return 1;

            // Orders by width times height. For example, 36x12 = 432 sorts before 24x24 = 576.
            // Shapes with the same area, such as 24x18 and 36x12, compare as equal.
            return (x.CallWidth.FloatValue * x.CallHeight.FloatValue)
                .CompareTo(y.CallWidth.FloatValue * y.CallHeight.FloatValue);
        }
    }

    /// <summary>
    /// One grid cell: its caption text, the size and name of the image drawn for it, and the call
    /// size answer it stands for.
    /// </summary>
    public class AnswerGridCell : IAnswerGridCell
    {
        private double m_dImageWidth;
        private double m_dImageHeight;
        private String m_sDisplayText;
        private WindowCallSizeAnswer m_oCallSizeAnswer;
        private String m_sImageName;

        public double ImageWidth
        {
            get
            {
                return m_dImageWidth;
            }
            set
            {
                m_dImageWidth = value;
            }
        }

        public double ImageHeight
        {
            get
            {
                return m_dImageHeight;
            }
            set
            {
                m_dImageHeight = value;
            }
        }

        public String DisplayText
        {
            get
            {
                return m_sDisplayText;
            }
            set
            {
                m_sDisplayText = value;
            }
        }

        public WindowCallSizeAnswer CallSizeAnswer
        {
            get
            {
                return m_oCallSizeAnswer;
            }
            set
            {
                m_oCallSizeAnswer = value;
            }
        }

        public String ImageName
        {
            get
            {
                return m_sImageName;
            }
            set
            {
                m_sImageName = value;
            }
        }

        /// <summary>
        /// Defaults to a 10 by 10 image with empty text and image name, and leaves CallSizeAnswer
        /// null.
        /// </summary>
        public AnswerGridCell()
        {
            m_dImageWidth = 10;
            m_dImageHeight = 10;
            m_sDisplayText = String.Empty;
            m_sImageName = String.Empty;
        }
        public AnswerGridCell(string text, double imageW, double imageH)
        {
            // Any size of zero or less is replaced with 50, so 0 or -5 gives 50 while 12.5 is
            // kept. This default differs from the 10 used by the parameterless constructor.
            if (imageW <= 0) { ImageWidth = 50; } else { ImageWidth = imageW; };
            if (imageH <= 0) { ImageHeight = 50; } else { ImageHeight = imageH; };
            // This overload always uses the image name "Rectangle"; the next overload takes the
            // name from the caller.
            ImageName = "Rectangle";
            DisplayText = text;
        }

        /// <summary>
        /// Applies the same 50 fallback for sizes of zero or less, but uses the caller's image
        /// name.
        /// </summary>
        public AnswerGridCell(string text, double imageW, double imageH, string imageName)
        {
            if (imageW <= 0) { ImageWidth = 50; } else { ImageWidth = imageW; };
            if (imageH <= 0) { ImageHeight = 50; } else { ImageHeight = imageH; };
            DisplayText = text;
            ImageName = imageName;
        }
    }

    /// <summary>
    /// An ObservableCollection of header strings, so bound views are notified when labels are added
    /// or removed.
    /// </summary>
    public class AnswerGridHeader : ObservableCollection <String>
    {
        public AnswerGridHeader() : base() {
        }
    }

    /// <summary>
    /// Holds the header label lists and the cell rows; each inner list in Answers is one row of
    /// cells.
    /// </summary>
    public class AnswerGrid : IAnswerGrid<AnswerGridCell, AnswerGridHeader>
    {
        private List<AnswerGridHeader> m_oWidths;
        private List<AnswerGridHeader> m_oHeights;
        private bool m_bHeightsAreShortSide;
        private AnswerGridHeader m_oHeader;
        private String m_sWidthsHeader;
        private String m_sHeightsHeader;
        private List<List<AnswerGridCell>> m_oAnswers;
        private string m_sEnterByLookDimensionsDimensionName;

        public List<AnswerGridHeader> Widths
        {
            get
            {
                return m_oWidths;
            }
            set
            {
                m_oWidths = value;
            }
        }

        /// <summary>
        /// Reads m_oWidths directly, so it throws until Widths has been assigned; the constructor
        /// does not create that list.
        /// </summary>
        public int NumWidths
        {
            get
            {
                return m_oWidths.Count;
            }
        }

        public List<AnswerGridHeader> Heights
        {
            get
            {
                return m_oHeights;
            }
            set
            {
                m_oHeights = value;
            }

        }

        /// <summary>
        /// A plain stored flag; nothing in this class swaps the width and height lists based on it.
        /// </summary>
        public bool HeightsAreShortSide
        {
            get
            {
                return m_bHeightsAreShortSide;
            }
            set
            {
                m_bHeightsAreShortSide = value;
            }
        }

        public AnswerGridHeader Header
        {
            get
            {
                return m_oHeader;
            }
            set
            {
                m_oHeader = value;
            }
        }

        public String WidthsHeader
        {
            get
            {
                return m_sWidthsHeader;
            }
            set
            {
                m_sWidthsHeader = value;
            }
        }

        public String HeightsHeader
        {
            get
            {
                return m_sHeightsHeader;
            }
            set
            {
                m_sHeightsHeader = value;
            }
        }

        public List<List<AnswerGridCell>> Answers
        {
            get
            {
                return m_oAnswers;
            }
            set
            {
                m_oAnswers = value;
            }
        }

        public string EnterByLookDimensionsDimensionName
        {
            get
            {
                return m_sEnterByLookDimensionsDimensionName;
            }
            set
            {
                m_sEnterByLookDimensionsDimensionName = value;
            }
        }

        /// <summary>
        /// Sets only the two header captions from resources. Widths, Heights, Header and Answers
        /// stay null until callers assign them.
        /// </summary>
        public AnswerGrid()
        {
            m_sWidthsHeader = ClassLibraryResource_Culture.StandardGridWidthHeader;
            m_sHeightsHeader = ClassLibraryResource_Culture.StandardGridHeightHeader;
        }
    }

    #region ActiveX Support Classes
    /// <summary>
    /// Class for sending output to a client program for ActiveX/COM support
    /// </summary>
    public class DiscreteProduct : MarshalByRefObject
    {
        private Guid gConfiguratorID;
        private string sProductCode;
        private float fQty;
        private bool bCalculatePrice;
        private string sOrderGroup;
        private float fLineItemQTY;

        /// <summary>
        /// A new product defaults to quantity 1, a line item quantity of 0, price calculation on,
        /// empty strings and an empty configurator GUID.
        /// </summary>
        public DiscreteProduct()
        {
            gConfiguratorID = Guid.Empty;
            sProductCode = "";
            fQty = 1;
            bCalculatePrice = true;
            sOrderGroup = "";
            fLineItemQTY = 0;
        }

        /// <summary>
        /// Returning null gives the remoted object a lease that never expires, so remoting never
        /// disconnects it while the client holds a reference.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public Guid ConfiguratorID
        {
            get
            {
                return gConfiguratorID;
            }
            set
            {
                gConfiguratorID = value;
            }
        }
        public string ProductCode
        {
            get
            {
                return sProductCode;
            }
            set
            {
                sProductCode = value;
            }
        }
        public float Qty
        {
            get
            {
                return fQty;
            }
            set
            {
                fQty = value;
            }
        }
        public float LineItemQTY
        {
            get
            {
                return fLineItemQTY;
            }
            set
            {
                fLineItemQTY = value;
            }
        }
        public bool CalculatePrice
        {
            get
            {
                return bCalculatePrice;
            }
            set
            {
                bCalculatePrice = value;
            }
        }
        public string OrderGroup
        {
            get
            {
                return sOrderGroup;
            }
            set
            {
                sOrderGroup = value;
            }
        }
    }


    #endregion
}
