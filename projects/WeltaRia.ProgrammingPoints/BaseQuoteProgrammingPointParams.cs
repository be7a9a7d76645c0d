using System;
using System.Collections.Generic;
using System.Linq;
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;
using TormeVex;

namespace WeltaRia.ProgrammingPoints
{
    #region " Enable Quote Programming Parameters"

    /// <summary>
    /// The parameters class for Enable Setup Charge Modification programming point
    /// </summary>
    public class EnableSetupChargeModificationParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// PM 3046
        /// Gets or sets a value indicating the setup charge.
        /// </summary>
        /// <value>The setup charge.</value>
        public SetupCharge SetupCharge { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="EnableSetupChargeModificationParameters" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public EnableSetupChargeModificationParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
    #endregion

    #region " Reject Quote Programming Parameters "

    /// <summary>
    /// The parameters class for Reject Quote programmming point
    /// </summary>
    public class RejectQuoteParams : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// PM2577: Gets or sets the message sent backed from the PP.  If this string
        /// is filled in, it will be given to the user
        /// </summary>
        public string Message { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="RejectQuoteParams" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public RejectQuoteParams(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }

    #endregion

    #region " Before Send In Quote Programming Parameters "

    /// <summary>
    /// Params class for the BeforeSendInQuote programming point
    /// </summary>
    public class BeforeSendInQuoteParam : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BeforeSendInQuoteParam" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public BeforeSendInQuoteParam(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }

        /// <summary>
        /// Gets or sets the results.
        /// </summary>
        /// <value>The results.</value>
        public IList<BeforeSendInQuoteResults> Results { get; set; }
    }
    #endregion

    #region " Before TQ New Assessment Line Parameters "

    /// <summary>
    /// Params class for the BeforeTQNewAssessmentLine programming point
    /// </summary>
    public class BeforeTQNewAssessmentLineParam : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BeforeTQNewAssessmentLineParam" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public BeforeTQNewAssessmentLineParam(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
    #endregion

    #region " Before New Line Item Parameters "

    /// <summary>
    /// Params class for the BeforeNewLineItem programming point
    /// </summary>
    public class BeforeNewLineItemParam : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BeforeNewLineItemParam" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public BeforeNewLineItemParam(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
    #endregion

    #region " BeforeInsertLineItem Parameters "

    /// <summary>
    /// Params class for the BeforeInsertLineItem programming point
    /// </summary>
    public class BeforeInsertLineItemParam : BaseLineItemMasterProgrammingPointParams
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BeforeInsertLineItemParam" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        /// <param name="selectedLIM">The selected LIM.</param>
        public BeforeInsertLineItemParam(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster selectedLIM)
            : base(appObject, quote, selectedLIM)
        {
        }
    }
    #endregion

    #region " BeforeQuotePrint Parameters"

    /// <summary>
    /// Params class for the BeforeQuotePrint programming point
    /// </summary>
    public class BeforeQuotePrintParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// PM2075: List of line items that the user selected to print.  If this value is null, the user pressed the 'Print Quote' button
        /// from the Proposal tab which prints all line items.
        /// </summary>
        public List<clsLineItemMaster> SelectedLines { get; set; }

        /// <summary>
        /// Defect #6685:  This property is set to true forces pp to force the lines to be refreshed.
        /// This is normally the case when the variable lines are updated,
        /// but some customers have custom variable line pop ups (which don't update the lines)
        /// AND override the variable line fields (which we don't know when they update).
        /// Therefore, when this property is set to true, the quote will be marked dirty also.
        /// </summary>
        public bool RefreshLinesAndMarkQuoteDirty { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="BeforeQuotePrintParameters" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public BeforeQuotePrintParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
    #endregion

    #region " AfterQuotePrintAttempt Parameters"

    /// <summary>
    /// Params class for the AfterQuotePrintAttempt programming point
    /// </summary>
    public class AfterQuotePrintAttemptParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AfterQuotePrintAttemptParameters" /> class.
        /// </summary>
        /// <param name="appObject">The app object.</param>
        /// <param name="quote">The quote.</param>
        public AfterQuotePrintAttemptParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
    #endregion


    #region "TotalPanelPriceDisplayOverrideParameters"

    /// <summary>
    /// TotalPanelPriceDisplayOverride Parameters
    /// </summary>
    public class TotalPanelPriceDisplayOverrideParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Gets or sets the Customer Total Freight.
        /// </summary>
        /// <value>The Customer Total Freight.</value>
        public string CustomerTotalFreight { get; set; }



        /// <summary>
        /// Gets or sets the Customer Total Labor.
        /// </summary>
        /// <value>The Customer Total Labor.</value>
        public string CustomerTotalLabor { get; set; }



        /// <summary>
        /// Gets or sets the Customer Total Tax.
        /// </summary>
        /// <value>The Customer Total Tax.</value>
        public string CustomerTotalTax { get; set; }



        /// <summary>
        /// Gets or sets the Customer Sub Total Price.
        /// </summary>
        /// <value>The Customer Sub Total Price.</value>
        public string CustomerSubTotalPrice { get; set; }



        /// <summary>
        /// Gets or sets the Customer Quote Discounts.
        /// </summary>
        /// <value>The Customer Quote Discounts.</value>
        public string CustomerQuoteDiscounts { get; set; }


        /// <summary>
        /// Gets or sets the Customer Total Price.
        /// </summary>
        /// <value>The Customer Total Price.</value>
        public string CustomerTotalPrice { get; set; }


        /// <summary>
        /// Gets or sets the Dealer Total Freight.
        /// </summary>
        /// <value>The Dealer Total Freight.</value>
        public string DealerTotalFreight { get; set; }


        /// <summary>
        /// Gets or sets the Dealer Total Handling.
        /// </summary>
        /// <value>The Dealer Total Handling.</value>
        public string DealerTotalHandling { get; set; }


        /// <summary>
        /// Gets or sets the Dealer Total Miscellaneous.
        /// </summary>
        /// <value>The Dealer Total Miscellaneous.</value>
        public string DealerTotalMisc { get; set; }


        /// <summary>
        /// Gets or sets the Dealer Total Tax1.
        /// </summary>
        /// <value>The Dealer Total Tax1.</value>
        public string DealerTotalTax1 { get; set; }

        /// <summary>
        /// Gets or sets the Dealer Total Tax2.
        /// </summary>
        /// <value>The Dealer Total Tax2.</value>
        public string DealerTotalTax2 { get; set; }

        /// <summary>
        /// Gets or sets the Dealer Quote Discounts.
        /// </summary>
        /// <value>The Dealer Quote Discounts.</value>
        public string DealerQuoteDiscounts { get; set; }

        /// <summary>
        /// Gets or sets the Dealer Sub Total Price.
        /// </summary>
        /// <value>The Dealer Sub Total Price.</value>
        public string DealerSubTotalPrice { get; set; }


        /// <summary>
        /// Gets or sets the Dealer Total Price.
        /// </summary>
        /// <value>The Dealer Total Price.</value>
        public string DealerTotalPrice { get; set; }


        /// <summary>
        /// Initializes a new instance of the <see cref="TotalPanelPriceDisplayOverrideParameters" /> class.
        /// </summary>
        public TotalPanelPriceDisplayOverrideParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }

    #endregion

    #region "LineItemControlPriceDisplayOverrideParameters"
    /// <summary>
    /// LineItemControlPriceDisplayOverride Parameters
    /// </summary>
    public class LineItemControlPriceDisplayOverrideParameters : BaseQuoteProgrammingPointParams
    {

        /// <summary>
        /// Gets or sets the Price Type .
        /// </summary>
        /// <value>Price Type.</value>
        public LineItemPriceType PriceType { get; set; }



        /// <summary>
        /// Gets or sets the Price Category.
        /// </summary>
        /// <value>The Price Category.</value>
        public LineItemPriceCategory PriceCategory { get; set; }



        /// <summary>
        /// Gets or sets the Two Step Option.
        /// </summary>
        /// <value>The Two Step Option.</value>
        public bool TwoStep { get; set; }



        /// <summary>
        /// Gets or sets the Two Step User.
        /// </summary>
        /// <value>The Two Step User.</value>
        public bool TwoStepUser { get; set; }



        /// <summary>
        /// Gets or sets the Display Customer Only.
        /// </summary>
        /// <value>The Display Customer Only.</value>
        public bool OnlyDisplayCustomerPrice { get; set; }


        /// <summary>
        /// Gets or sets the Hide Customer Price.
        /// </summary>
        /// <value>The Hide Customer Price.</value>
        public bool HideCustomerPrice { get; set; }


        /// <summary>
        /// Gets or sets the Default Price.
        /// </summary>
        /// <value>The Default Price.</value>
        public string DefaultPrice { get; set; }

        /// <summary>
        /// Gets or sets the line item pricing object .
        /// </summary>
        /// <value>The line item pricing object.</value>
        public object LineItemPricingObject { get; set; }


        /// <summary>
        /// Gets or sets the display type to return.
        /// </summary>
        /// <value>The display type to return.</value>
        public LineItemPricingDisplayType DisplayTypeToReturn { get; set; }


        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="LineItemControlPriceDisplayOverrideParameters" /> class.
        /// </summary>
        public LineItemControlPriceDisplayOverrideParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {

        }
    }
    #endregion


    #region "PricingDisplayControlParameters"
    /// <summary>
    /// PricingDisplayControl Parameters
    /// </summary>
    public class PricingDisplayControlParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Gets or sets the line item.
        /// </summary>
        /// <value>The line item.</value>
        public clsLineItem LineItem { get; set; }


        /// <summary>
        /// Gets or sets the line item master.
        /// </summary>
        /// <value>The line item master.</value>
        public clsLineItemMaster LineItemMaster { get; set; }

        /// <summary>
        /// Gets or sets the type of the pricing display .
        /// </summary>
        /// <value>The type of the pricing display .</value>
        public PricingDisplayTypes PricingDisplayType { get; set; }

        /// <summary>
        /// Gets or sets the pricing display location.
        /// </summary>
        /// <value>The pricing display location.</value>
        public PricingDisplayLocations PricingDisplayLocation { get; set; }


        /// <summary>
        /// Gets or sets the intended price to display.
        /// </summary>
        /// <value>The Intended  price to display.</value>
        public string IntendedPriceToDisplay { get; set; }


        /// <summary>
        /// Gets or sets the overridden price to display.
        /// </summary>
        /// <value>The overridden price to display.</value>
        public string OveriddenPriceToDisplay { get; set; }


        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="PricingDisplayControlParameters" /> class.
        /// </summary>
        public PricingDisplayControlParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {

        }
    }
    #endregion


    #region "BeforeEngineeringParameters  - 11/2009"
    /// <summary>
    /// BeforeEngineeringParameters Parameters
    /// </summary>
    public class BeforeEngineeringParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Gets or sets a boolean to run the order consistency check.
        /// </summary>
        /// <value>boolean to set.</value>
        public bool RunConsistencyCheck { get; set; }

        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="BeforeEngineeringParameters" /> class.
        /// </summary>
        public BeforeEngineeringParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {

        }
    }
    #endregion

}
