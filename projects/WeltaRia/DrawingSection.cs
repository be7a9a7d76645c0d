using System;
using System.Collections.Generic;
using System.Linq;

using ClassLibraryResource_Culture = WeltaRia.ClassLibraryResource.Strings;

namespace WeltaRia
{
    /// <summary>
    /// Stores information required to identify a drawing
    /// </summary>
    public class DrawingSection
    {
        #region Static Methods
        /// <summary>
        /// Default drawing number corresponding to the first drawing (historically DrawMeNumber = 0).
        /// </summary>
        public const int DEFAULT_DRAWING_NUMBER = 0;

        /// <summary>
        /// Gets the default drawing section description when not specified as being loaded from the DB.
        /// </summary>
        /// <returns>The default drawing section.</returns>
        public static DrawingSection GetApplicationDefault()
        {
            // The default drawing is named with the localized "Elevation" string and has display
            // order 0.
            return GetApplicationDefault(WeltaRia.ClassLibraryResource.Strings.Elevation, 0);
        }

        /// <summary>
        /// Gets the default drawing section description with a custom drawing name.
        /// </summary>
        /// <param name="drawingName">Name of the drawing.</param>
        /// <param name="displayOrder"></param>
        /// <returns>The default drawing section.</returns>
        public static DrawingSection GetApplicationDefault(string drawingName, int displayOrder)
        {
            // The default section uses drawing number 0 and turns on every flag the constructor
            // takes, including ShowOnDEC. It also opts into the standard dimension display logic.
            return new DrawingSection(DEFAULT_DRAWING_NUMBER, drawingName, true, true, true, true, true)
                       {
                           UseStandardLogicForWhetherToDisplayDimensions = true,
                           DisplayOrder = displayOrder,
                       };
        }
        #endregion

        #region Constructors
        /// <summary>
        /// Constructor which allows all of the properties to be set.
        /// </summary>
        /// <param name="DrawMeNumber">Draw Me Number</param>
        /// <param name="DisplayName">Display Name</param>
        /// <param name="SaveToLineItem">Save to Line Item</param>
        /// <param name="PrimaryOnLineItem">Primary On Line item</param>
        public DrawingSection(int DrawMeNumber, string DisplayName, bool SaveToLineItem, bool PrimaryOnLineItem)
            : this(DrawMeNumber, DisplayName, SaveToLineItem, PrimaryOnLineItem, false, true, true)
        {
        }

        /// <summary>
        /// Constructor which allows all of the properties to be set.
        /// </summary>
        /// <param name="DrawMeNumber">Draw Me Number</param>
        /// <param name="DisplayName">Display Name</param>
        /// <param name="SaveToLineItem">Save to Line Item</param>
        /// <param name="PrimaryOnLineItem">Primary On Line item</param>
        /// <param name="ShowOnDEC">Show On DEC</param>
        /// <param name="PrimaryPC">Primary PC</param>
        /// <param name="HideDimLines">Hide Dim Lines</param>
        public DrawingSection(int DrawMeNumber, string DisplayName, bool SaveToLineItem, bool PrimaryOnLineItem,
            bool ShowOnDEC, bool PrimaryPC, bool HideDimLines)
        {
            this.DrawMeNumber = DrawMeNumber;
            this.DisplayName = DisplayName;
            this.PrimaryOnLineItem = PrimaryOnLineItem;
            this.SaveToLineItem = SaveToLineItem;
            this.ShowOnDEC = ShowOnDEC;
            this.DrawsIntoPrimaryPC = PrimaryPC;
            this.HideDimensionLinesOnDEC = HideDimLines;
            // Windows always starts as an empty list rather than null. Properties not set here
            // keep their language defaults: Type, DetailsDrawingsID and DisplayOrder start at zero
            // and the other flags at false.
            this.Windows = new List<object>();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Hide Dimension Lines On DEC
        /// </summary>
        public bool HideDimensionLinesOnDEC { get; set; }
        /// <summary>
        /// Drawings into Primary PC
        /// </summary>
        public bool DrawsIntoPrimaryPC { get; set; }
        /// <summary>
        /// ShowOn DEC
        /// </summary>
        public bool ShowOnDEC { get; set; }
        /// <summary>
        /// Draw Me Number
        /// </summary>
        public int DrawMeNumber { get; set; }
        /// <summary>
        /// Display Name
        /// </summary>
        public string DisplayName { get; set; }
        /// <summary>
        /// Primary On Line Item
        /// </summary>
        public bool PrimaryOnLineItem { get; set; }
        /// <summary>
        /// Save to Line Item
        /// </summary>
        public bool SaveToLineItem { get; set; }
        /// <summary>
        /// Use Standard Logic for Whether To Display Dimensions
        /// </summary>
        public bool UseStandardLogicForWhetherToDisplayDimensions { get; set; }
        /// <summary>
        /// Window Display String
        /// </summary>
        public string WindowDisplayString { get; set; }
        /// <summary>
        /// Windows
        /// </summary>
        public List<object> Windows { get; set; }
        /// <summary>
        /// EDML Model
        /// </summary>
        public object EDMLModel { get; set; }

        /// <summary>
        /// ToString override
        /// </summary>
        /// <returns>The name of this drawing section</returns>
        public override string ToString()
        {
            // Never returns null, even when DisplayName is unset.
            return DisplayName ?? string.Empty;
        }

        /// <summary>
        /// Determines if there is an associated DP detail with this drawing.
        /// </summary>
        public bool DesignPointDetail { get; set; }

        /// <summary>
        /// Identifies the DP detail with the which this drawing is associated.
        /// </summary>
        public int DetailsDrawingsID { get; set; }

        /// <summary>
        /// Name of the image displayed on the DEC
        /// </summary>
        public string ImageName { get; set; }

        /// <summary>
        /// Image displayed on the DEC
        /// </summary>
        public object Image { get; set; }

        /// <summary>
        /// Type of the drawing section
        /// </summary>
        public DrawingSectionType Type { get; set; }

        /// <summary>
        /// Gets/Sets the order of the drawings
        /// </summary>
        public int DisplayOrder { get; set; }

        /// <summary>
        /// Gets/Sets whether or not this drawing is a 3D scene.
        /// </summary>
        public bool Is3D { get; set; }

        /// <summary>
        /// Gets/Sets whether this drawing section has a linked parametric drawing with it.
        /// </summary>
        public bool RunParametric { get; set; }

        /// <summary>
        /// Gets/Sets whether or not this drawing is a web3D scene.
        /// </summary>
        public bool IsWeb3D { get; set; }
        #endregion
    }

    /// <summary>
    /// List of drawing sections
    /// </summary>
    public class DrawingSectionList : List<DrawingSection>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DrawingSectionList"/> class.
        /// </summary>
        public DrawingSectionList()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DrawingSectionList"/> class.
        /// </summary>
        /// <param name="capacity">The capacity.</param>
        public DrawingSectionList(int capacity)
            : base(capacity)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DrawingSectionList"/> class.
        /// </summary>
        /// <param name="collection">The collection.</param>
        public DrawingSectionList(IEnumerable<DrawingSection> collection) : base (collection)
        {
        }

        /// <summary>
        /// Find drawing marked as Primary on Line for Product Configurator
        /// </summary>
        /// <returns></returns>
        public DrawingSection FindPrimaryOnLine()
        {
            // Returns the first section flagged PrimaryOnLineItem in list order. If several are
            // flagged, the later ones are ignored. Returns null when none is flagged.
            foreach (DrawingSection oDrawingSection in this)
            {
                if (oDrawingSection.PrimaryOnLineItem)
                {
                    return oDrawingSection;
                }
            }

            return null;
        }

        /// <summary>
        /// Find Drawing section that is identified as DrawingNumber = 0
        /// </summary>
        /// <returns>Drawing section identified as 0</returns>

        public DrawingSection FindZero()
        {
            // Looks for the same number as DEFAULT_DRAWING_NUMBER. Returns the first match or
            // null.
            foreach (DrawingSection oDrawingSection in this)
            {
                if (oDrawingSection.DrawMeNumber == 0)
                {
                    return oDrawingSection;
                }
            }

            return null;
        }

        /// <summary>
        /// Find drawing with associated DrawMeNumber
        /// </summary>
        /// <param name="DrawSection"></param>
        /// <returns></returns>
        public DrawingSection FindByDrawMeNumber(int DrawSection)
        {
            // Returns the first section with the given number, or null. Duplicate numbers beyond
            // the first are never returned.
            foreach (DrawingSection oDrawingSection in this)
            {
                if (oDrawingSection.DrawMeNumber == DrawSection)
                {
                    return oDrawingSection;
                }
            }

            return null;
        }

        /// <summary>
        /// Filters on SaveToLineItem alone, regardless of section type. Returns a new list of the
        /// same section instances.
        /// </summary>
        public DrawingSectionList GetDrawingsToSave()
        {
            //Create return value
            DrawingSectionList oRes = new DrawingSectionList(Count);

            foreach (DrawingSection oDS in this)
            {
                if (oDS.SaveToLineItem)
                {
                    oRes.Add(oDS);
                }
            }

            return oRes;
        }

        /// <summary>
        /// Only sections of type Drawing are shown, so photo sections are excluded even when
        /// ShowOnDEC is set.
        /// </summary>
        public DrawingSectionList GetDrawingsToShow()
        {
            //Create return value
            DrawingSectionList oRes = new DrawingSectionList(Count);

            foreach (DrawingSection oDS in this)
            {
                if (oDS.ShowOnDEC && oDS.Type == DrawingSectionType.Drawing)
                {
                    oRes.Add(oDS);
                }
            }

            return oRes;
        }

        /// <summary>
        /// Method to get the drawings to show on the Overview tab.
        /// </summary>
        /// <returns></returns>
        public DrawingSectionList GetProductPhotos()
        {
            //Create return value
            DrawingSectionList photos = new DrawingSectionList(Count);

            foreach (DrawingSection ds in this)
            {
                // Photo sections without an image name are skipped.
                if(ds.ShowOnDEC && ds.Type == DrawingSectionType.Photo && !string.IsNullOrEmpty(ds.ImageName))
                {
                    photos.Add(ds);
                }
            }

            return photos;
        }
    }

    /// <summary>
    /// Simple class to hold onto which drawings to display on the configurator drawing tab.
    /// </summary>
    public class SelectedDrawingInformation
    {
        /// <summary>
        ///Default constructor.
        /// </summary>
        public SelectedDrawingInformation()
        {

        }

        /// <summary>
        /// Copy constructor that uses information from a drawing section.
        /// </summary>
        /// <param name="DrawingSection"></param>
        public SelectedDrawingInformation(DrawingSection DrawingSection)
        {
            // Copies only the identifying fields. A null section throws.
            this.DetailDrawingID = DrawingSection.DetailsDrawingsID;
            this.DrawMeNumber = DrawingSection.DrawMeNumber;
            this.DisplayName = DrawingSection.DisplayName;
            this.WindowDisplayString = DrawingSection.WindowDisplayString;
        }

        /// <summary>
        /// Detail Drawing ID
        /// </summary>
        public int DetailDrawingID { get; set; }

        /// <summary>
        /// Draw Me Number
        /// </summary>
        public int DrawMeNumber { get; set; }

        /// <summary>
        /// Display Name
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// Window Display String
        /// </summary>
        public string WindowDisplayString { get; set; }
    }
}
