/*
 * Declares parameter classes that each pass an application object and a quotation straight to a
 * shared base constructor and add no logic of their own. Most add no members, so they differ only
 * by type, while OrderStartWorkflowParams also carries two settable values.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    #region Attributes

    #region Quote

    public class BeforeStartWorkflowParams : BaseQuoteProgrammingPointParams
    {
        public BeforeStartWorkflowParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }

   public class OrderStartWorkflowParams : BaseQuoteProgrammingPointParams
    {
       /// <summary>
       /// Holds false until set.
       /// </summary>
       public bool ShouldStartWorkflow { get; set; }
       /// <summary>
       /// Nullable and separate from ShouldStartWorkflow, so nothing here keeps the two values
       /// consistent.
       /// </summary>
       public int? WorkflowID { get; set; }
        public OrderStartWorkflowParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }

    public class GetDiscountEffectiveDateParams : BaseQuoteProgrammingPointParams
    {
        public GetDiscountEffectiveDateParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }

    public class NewPKHasBeenReleasedForLineItemsParams : BaseQuoteProgrammingPointParams
    {
        public NewPKHasBeenReleasedForLineItemsParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }

    public class BeforeQuoteEffectiveDateDisabledParams : BaseQuoteProgrammingPointParams
    {
        public BeforeQuoteEffectiveDateDisabledParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }

    #endregion Quote

    #region Liste Line Item

    /// <summary>
    /// Although it sits in the line item region, it derives from the quote-level base and takes no
    /// line item.
    /// </summary>
    public class GetAllowedBrandsForPartConfiguratorParameters : BaseQuoteProgrammingPointParams
    {
        public GetAllowedBrandsForPartConfiguratorParameters(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {            
        }

    }
    #endregion Line Item
    #endregion Attributes
}
