namespace WeltaRia
{
    public abstract partial class AVSACommon
    {
        /// <summary>
        /// The frame dimensions from the tip-to-tip ones (paired by index): a PK common class
        /// takes its own offsets off; with none, the frame is the tip-to-tip size.
        /// </summary>
        public virtual void GetFrameFromTipToTip(DimensionList TipToTipDimensions, DimensionList FrameDimensions, TipToTipTypes TipToTipType, AWindowset Windowset)
        {
            CopyTipToTipToFrame(TipToTipDimensions, FrameDimensions);
        }

        /// <summary>
        /// The tip-to-tip dimensions from the frame ones (paired by index): a PK common class adds
        /// its own offsets; with none, the tip-to-tip size is the frame.
        /// </summary>
        public virtual void GetTipToTipFromFrame(DimensionList FrameDimensions, DimensionList TipToTipDimensions, TipToTipTypes TipToTipType, AWindowset Windowset)
        {
            CopyTipToTipToFrame(FrameDimensions, TipToTipDimensions);
        }

        // The line's figures the PK library's pricing, description and limitation scripts set on
        // the common object; the configurator copies them to the line item.
        public float BasePrice { get; set; }
        public double PackingCharge { get; set; }
        public double InstallationCharge { get; set; }
        public double ServiceCharge { get; set; }
        public double ManufacturerFreight { get; set; }
        public bool CanHaveServiceCharge { get; set; }
        public bool HasPKCustomSetupCharge { get; set; }
        public TormeVex.Quotation.CanceledStatus Cancelled { get; set; }
        public TormeVex.Quotation.Installable Installable { get; set; }
        public bool IsDoor { get; set; }
        public bool IsScreen { get; set; }
        public int GlassCount { get; set; }
        public int OSMCount { get; set; }
        public string PKNotes { get; set; }
        public int SpecialOrderStatusID { get; set; }
        public string UnitType { get; set; }
        /// <summary>The customer's pricing modifiers (clsNameValueVisible), as PricingModifiers are the dealer's.</summary>
        public System.Collections.ArrayList CustomerPricingModifiers { get; set; } = new System.Collections.ArrayList();
        /// <summary>The amounts of the line the customer's discount applies to (clsNameValueVisible).</summary>
        public System.Collections.ArrayList CustomerDiscountableAmountMods { get; set; } = new System.Collections.ArrayList();

        // The PK library's hooks: a brand's common class overrides them; the generic one has no
        // description, price or limitation rules of its own.
        public virtual void GenerateDescriptions()
        {
        }

        public virtual void Pricing()
        {
        }

        public virtual void CalcLimitations()
        {
        }

        public virtual void ValidateQuestionDimensions()
        {
        }

        internal static void CopyTipToTipToFrame(DimensionList TipToTipDimensions, DimensionList FrameDimensions)
        {
            for (int i = 0; i < TipToTipDimensions.Count && i < FrameDimensions.Count; i++)
                if (FrameDimensions[i] != null)
                    FrameDimensions[i].Value = TipToTipDimensions[i].Value;
        }

        /// <summary>The client stock unit of the mulled unit's line (WindowAndDoorConfigurator sets it by the line's number).</summary>
        public int ClientStockUnitID { get; set; }
    }
}
