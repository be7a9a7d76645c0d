using System;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A configured product selection: its windowsets, the objects the program hands it, its
    /// mull window groups and its dimensions.
    /// </summary>
    public abstract partial class AWindowGroup : AVSAObject
    {

        public WindowsetList WindowSets { get; } = new WindowsetList();

        public List<AMullWindowGroup> mullWindowGroups { get; set; } = new List<AMullWindowGroup>();

        public DimensionList Dimensions { get; set; } = new DimensionList();

        /// <summary>The group's width and height: its width and height dimensions' values, 0 without one.</summary>
        public float GetWidth() => Dimensions.FindByType(MeasurementTypes.Width)?.Value ?? 0;
        public float GetHeight() => Dimensions.FindByType(MeasurementTypes.Height)?.Value ?? 0;

        /// <summary>The windows of every windowset, in order.</summary>
        public WindowList GetAllWindows()
        {
            WindowList windows = new WindowList();
            foreach (AWindowset windowset in WindowSets)
                foreach (AWindow window in windowset.Windows)
                    windows.Add(window);
            return windows;
        }

        /// <summary>
        /// The units of every windowset and, after each unit, its sub-units at every depth, as the generated rules
        /// check "any unit subunit"; the flags choose whether units and sub-units are listed.
        /// </summary>
        public WindowList GetAllWindowsAndSubunits(bool IncludeUnits, bool IncludeSubUnits)
        {
            WindowList windows = new WindowList();
            foreach (AWindow unit in GetAllWindows())
            {
                if (IncludeUnits)
                    windows.Add(unit);
                if (IncludeSubUnits)
                    windows.AddRange(unit.SubUnits.GetAllSubUnits());
            }
            return windows;
        }

        /// <summary>The drawing of the group, as the render control's prime containers.</summary>
        public abstract ArrayList GetPrimeContainers();

        public PricingVersions PricingVersion { get; set; }

        public TormeVex.Quotation.clsQuotation Quote { get; set; }

        public TormeVex.WebConfiguratorContext WebContext { get; set; }

        public DiscountInfoList AvailableDiscountInfos { get; set; }

        public PromotionList AvailablePromotions { get; set; }

        public WarrantyList WarrantiesAvailable { get; set; }

        public virtual void InitDatabaseObjects()
        {
        }

        public DateTime MarkupDate { get; set; }

        public string CommentRoomField { get; set; }

        public CalculateStartYsVersions CalculateStartYsVersion { get; set; }

        public Guid ID { get; set; } = Guid.NewGuid();
        public float Quantity { get; set; } = 1;
        public bool GrowSize { get; set; }
        public bool StartYCalculationsPKManaged { get; set; }
        public TipToTipTypes TipToTipType { get; set; }
        public string ShortDescription { get; set; }

        /// <summary>The mulls between the group's window sets.</summary>
        public MullList mulls { get; set; } = new MullList();

        /// <summary>The line items a PK library adds to the group (their own commons).</summary>
        public List<AVSACommon> AdditionalLines { get; set; } = new List<AVSACommon>();

        /// <summary>The name and value pairs the group reports (descriptions...).</summary>
        public TormeVex.NameValue.clsNameValueList ReportValues { get; set; } = new TormeVex.NameValue.clsNameValueList();

        /// <summary>The group's advanced drawing parametric (a PK library object), when it has one.</summary>
        public object ADP { get; set; }
    }
}
