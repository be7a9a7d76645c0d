using System;
using TormeVex;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The common PK script object of a brand.</summary>
    public abstract partial class AVSACommon : AVSAObject
    {

        public DateTime MarkupDate { get; set; }

        public bool CommentRoomFieldEdited { get; set; }

        public string GroupName { get; set; }

        public string CommentRoomField { get; set; }

        public QuestionGroupList WrappingQuestionGroups { get; set; }

        /// <summary>The line item's units, window sets and mulls.</summary>
        public WindowList Windows { get; set; } = new WindowList();
        public WindowsetList WindowSets { get; set; } = new WindowsetList();
        public MullList Mulls { get; set; } = new MullList();

        /// <summary>The line items a PK library adds to this one (their own commons).</summary>
        public ModelArrayList<AVSACommon> AdditionalLines { get; set; } = new ModelArrayList<AVSACommon>();

        public Guid ID { get; set; } = Guid.NewGuid();

        /// <summary>The line item's bill of materials, assembly by assembly.</summary>
        public MultilevelBomList MultiLevelBOM { get; set; } = new MultilevelBomList();

        public TormeVex.NameValue.clsNameValueList ExtraFields { get; set; } = new TormeVex.NameValue.clsNameValueList();
        public PerformanceRatingValueList PerformanceRatingValues { get; set; } = new PerformanceRatingValueList();
        public LimitationList LimitationErrors { get; set; } = new LimitationList();

        // The line item's descriptions and codes.
        public string ProductCode { get; set; }
        public string CategoryCode { get; set; }
        public string Category1 { get; set; }
        public string Category2 { get; set; }
        public string Category3 { get; set; }
        public string Category4 { get; set; }
        public string Category5 { get; set; }
        public string Series { get; set; }
        public string ShortDescription { get; set; }
        public string LongDescription { get; set; }
        public string ManufacturingBranchName { get; set; }
        public string ShippingBranchName { get; set; }
        public string ShippingVolume { get; set; }
        public string OverAllUnitSize { get; set; }
        public string OverallRO { get; set; }
        public string PKGeneratedLineID { get; set; }
        public string OriginalOrderNumber { get; set; }
        public bool IsRemake { get; set; }
        public int ExtraLineQuantity { get; set; } = 1;
        public bool CustomProcess { get; set; }
        public bool UserSelectedCustomProcess { get; set; }
        public float ROWidth { get; set; }
        public float ROHeight { get; set; }
        public float OABrickmouldWidth { get; set; }
        public float OABrickmouldHeight { get; set; }
        public float CurrentCPDealerPrice { get; set; }

        // The line item's performance ratings as reported (DP, U-value, VT, SHGC).
        public string DPRating { get; set; }
        public string UValue { get; set; }
        public string UValue2 { get; set; }
        public string VisibleLightTransmittance { get; set; }
        public string VisibleLightTransmittance2 { get; set; }
        public string SolarHeatGain { get; set; }
        public string SolarHeatGain2 { get; set; }

        /// <summary>The colors (0xAARRGGBB text) the line item is drawn in.</summary>
        public System.Collections.ArrayList LineColors { get; set; } = new System.Collections.ArrayList();

        /// <summary>The discounts the user may apply, and those applied (clsNameValueVisible, as the configurator reads them).</summary>
        public TormeVex.NameValue.clsNamefValueList AvailableDiscounts { get; set; } = new TormeVex.NameValue.clsNamefValueList();
        public System.Collections.ArrayList Discounts { get; set; } = new System.Collections.ArrayList();

        /// <summary>The price modifiers of the line item (clsNameValueVisible), as the configurator reads them.</summary>
        public System.Collections.ArrayList PricingModifiers { get; set; } = new System.Collections.ArrayList();

        /// <summary>Applies a discount of that amount, replacing one of the same name when Replace is set.</summary>
        public void AddDiscount(string Name, float Value, bool Replace)
        {
            if (Replace)
                for (int i = Discounts.Count - 1; i >= 0; i--)
                    if (((TormeVex.NameValue.clsNameValueVisible)Discounts[i]).Name == Name)
                        Discounts.RemoveAt(i);
            Discounts.Add(new TormeVex.NameValue.clsNameValueVisible(Name, Value.ToString(), true));
        }

        /// <summary>What the line item draws.</summary>
        public ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC { get; set; } = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();

        /// <summary>Draws the line item; a PK common class draws its own.</summary>
        public virtual void DrawMe()
        {
        }
    }
}
