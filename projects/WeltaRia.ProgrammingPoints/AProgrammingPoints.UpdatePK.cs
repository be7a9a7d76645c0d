/*
 * Declares the per-line hooks of AProgrammingPoints and the parameter and result classes they
 * take. Each default lets the host's action go on: the Before and After hooks return true, the
 * Attempt hooks hand back the outcome the host passes in, and the copy hook returns an empty
 * result. Only LineItemMissingPKCanDelete and DoesTieredPricingExistForBrand return false. Most
 * parameter classes derive from BaseLineItemMasterProgrammingPointParams, so they carry the
 * application object, the quote and the line item master, plus any fields of their own.
 */
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The line hooks ZALDETIA.UpdatePK's EditItemShared raises; by default each lets the action go on.</summary>
    public abstract partial class AProgrammingPoints
    {
        public virtual bool BeforeEditLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject) { return true; }
        public virtual bool AfterEditLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject) { return true; }
        /// <summary>
        /// Passes the host's outcome through unchanged: a currentResult of false returns false. An
        /// override can change the host's outcome by returning something else.
        /// </summary>
        public virtual bool AfterEditLineItemAttempt(clsQuotation quote, clsLineItemMaster LIM, clsApplicationObject appObject, bool currentResult) { return currentResult; }
        /// <summary>Lets the customer edit the line in its own way; by default the configurator edits it.</summary>
        public virtual void InsteadOfLineItemEdit(InsteadOfLineItemEditParameter parameter) { }
        /// <summary>Lets the customer edit a service order line; by default the service line screen does.</summary>
        public virtual bool EditServiceOrder(EditServiceOrderInfo serviceOrderInfo) { return true; }
        /// <summary>
        /// Like the other bool hooks here without a summary, this returns true by default.
        /// </summary>
        public virtual bool UpdateCustomColor(UpdateCustomColorInfo colorInfo) { return true; }
        public virtual bool BeforeNewLineItem(BeforeNewLineItemParam param) { return true; }
        public virtual bool AfterNewLineItem(clsQuotation oQuote, clsLineItemMaster oNewLIM, clsApplicationObject oAppObject) { return true; }
        public virtual bool BeforeInsertLineItem(BeforeInsertLineItemParam param) { return true; }
        public virtual bool AfterInsertLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsLineItemMaster oInsertedLIM, clsApplicationObject oAppObject) { return true; }
        public virtual bool BeforeDeleteLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject) { return true; }
        /// <summary>Whether a line whose PK is missing may be deleted; by default it may not.</summary>
        public virtual bool LineItemMissingPKCanDelete(LineItemMasterRelatedParams param) { return false; }
        /// <summary>Whether the deleted line is removed from the quote; otherwise its line items are only marked deleted.</summary>
        public virtual bool LineItemDeleteCanDelete(LineItemMasterRelatedParams param) { return true; }
        /// <summary>
        /// Receives a DeleteLineItemInfo whose DeletedLIM the constructor does not set.
        /// </summary>
        public virtual bool LineItemDeleteBeforeScreenRefresh(DeleteLineItemInfo deleteLineItemInfo) { return true; }
        public virtual bool AfterDeleteLineItem(clsQuotation oQuote, clsApplicationObject oAppObject) { return true; }
        public virtual bool BeforeCopyLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject) { return true; }
        /// <summary>
        /// The default is a new results object, so HidePriceOverrideForm stays false.
        /// </summary>
        public virtual DuringCopyLineItemBeforeUpdateResults DuringCopyLineItemBeforeUpdateWithOutput(DuringCopyLineItemBeforeUpdateParameters parameters) { return new DuringCopyLineItemBeforeUpdateResults(); }
        /// <summary>
        /// Returns the Success the host reported, so by default the copy's outcome stands as it
        /// was.
        /// </summary>
        public virtual bool AfterCopyLineItemAttempt(CopyLineItemInfo copyLineItemInfo) { return copyLineItemInfo.Success; }
        /// <summary>
        /// Only this quantity hook receives the requested quantity, as a float. The master-level
        /// BeforeLIMQuantityChange has no quantity argument.
        /// </summary>
        public virtual bool BeforeLIQuantityChange(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject, float fNewQuantity) { return true; }
        public virtual bool BeforeLIMQuantityChange(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject) { return true; }
        /// <summary>
        /// Like AfterEditLineItemAttempt, this passes currentResult through unchanged.
        /// </summary>
        public virtual bool AfterLIQuantityChangeAttempt(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject, bool currentResult) { return currentResult; }
        public virtual bool AfterLIMQuantityChangeAttempt(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject, bool currentResult) { return currentResult; }
        public virtual bool BeforeUpdateMargin(BeforeUpdateMarginParameters Param) { return true; }
        public virtual bool AfterUpdateMargin(AfterUpdateMarginParameters Param) { return true; }
        /// <summary>Whether the brand is priced by tiered promotions; by default no brand is.</summary>
        public virtual bool DoesTieredPricingExistForBrand(DoesTieredPricingExistForBrandParameters parameters) { return false; }
    }

    /// <summary>
    /// Tells a margin hook whether the update concerns the whole line item master or a single line
    /// item.
    /// </summary>
    public enum BeforeUpdateMarginParametersTypes { LineItemMaster, LineItem }

    public enum AfterUpdateMarginParametersTypes { LineItemMaster, LineItem }

    public class BeforeUpdateMarginParameters : BaseLineItemMasterProgrammingPointParams
    {
        /// <summary>
        /// The argument order differs from the base class's order (appObject, quote,
        /// lineItemMaster); the constructor reorders them for base. afterEdit defaults to false, so
        /// callers may leave it out.
        /// </summary>
        public BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes type, clsQuotation quote, clsLineItemMaster lineItemMaster, clsLineItem lineItem, clsApplicationObject appObject, bool afterEdit = false)
            : base(appObject, quote, lineItemMaster)
        {
            Type = type;
            LineItem = lineItem;
            AfterEdit = afterEdit;
        }

        public BeforeUpdateMarginParametersTypes Type { get; set; }
        public clsLineItem LineItem { get; set; }
        public bool AfterEdit { get; set; }
    }

    /// <summary>
    /// The after-margin parameters mirror the before-margin ones, but have no AfterEdit flag.
    /// </summary>
    public class AfterUpdateMarginParameters : BaseLineItemMasterProgrammingPointParams
    {
        public AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes type, clsQuotation quote, clsLineItemMaster lineItemMaster, clsLineItem lineItem, clsApplicationObject appObject)
            : base(appObject, quote, lineItemMaster)
        {
            Type = type;
            LineItem = lineItem;
        }

        public AfterUpdateMarginParametersTypes Type { get; set; }
        public clsLineItem LineItem { get; set; }
    }

    /// <summary>
    /// Does not derive from the programming point base classes, so it carries no application
    /// object. It holds only the quote and the brand's ID.
    /// </summary>
    public class DoesTieredPricingExistForBrandParameters
    {
        public DoesTieredPricingExistForBrandParameters(clsQuotation quote, int brandID)
        {
            Quote = quote;
            BrandID = brandID;
        }

        public clsQuotation Quote { get; set; }
        public int BrandID { get; set; }
    }

    public class DuringCopyLineItemBeforeUpdateParameters : BaseLineItemMasterProgrammingPointParams
    {
        /// <summary>
        /// The copy is stored as LineItemMaster, so a hook sees the new line rather than the line
        /// it was copied from.
        /// </summary>
        public DuringCopyLineItemBeforeUpdateParameters(clsLineItemMaster copy, clsQuotation quote, clsApplicationObject appObject)
            : base(appObject, quote, copy)
        {
        }
    }

    public class DuringCopyLineItemBeforeUpdateResults
    {
        /// <summary>The copy takes no overridden prices and the user is not asked.</summary>
        public bool HidePriceOverrideForm { get; set; }
    }

    public class InsteadOfLineItemEditParameter : BaseLineItemMasterProgrammingPointParams
    {
        public InsteadOfLineItemEditParameter(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster)
            : base(appObject, quote, lineItemMaster)
        {
        }

        /// <summary>
        /// Nullable, so a hook can tell when no parent configurator type was given.
        /// </summary>
        public TormeVex.ConfiguratorTypes? ParentConfiguratorType { get; set; }
        public System.IntPtr ParentWindowHandle { get; set; }
        public TormeVex.ConfiguratorStruct ConfiguratorStructure { get; set; }
        /// <summary>Set by the hook when it edited the line itself.</summary>
        public bool InterceptedLineItemEdit { get; set; }
        /// <summary>
        /// None of these outputs is set by the constructor, so they start as false or null until
        /// assigned.
        /// </summary>
        public bool LineItemChanged { get; set; }
        public LineItemMasterList NewLineItems { get; set; }
        public System.Collections.Generic.List<clsLineItemMaster> AdditionalLinesEdited { get; set; }
    }

    public class CopyLineItemInfo : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Derives from the quote-level base class rather than the line-level one, so the source
        /// line and its clone are carried as their own properties, LIM and LIMClone.
        /// </summary>
        public CopyLineItemInfo(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lim, clsLineItemMaster limClone, bool success)
            : base(appObject, quote)
        {
            LIM = lim;
            LIMClone = limClone;
            Success = success;
        }

        public clsLineItemMaster LIM { get; set; }
        public clsLineItemMaster LIMClone { get; set; }
        public bool Success { get; set; }
    }

    public class DeleteLineItemInfo : BaseQuoteProgrammingPointParams
    {
        public DeleteLineItemInfo(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }

        /// <summary>
        /// The constructor does not set this, so it stays null until someone assigns it.
        /// </summary>
        public clsLineItemMaster DeletedLIM { get; set; }
    }
}
