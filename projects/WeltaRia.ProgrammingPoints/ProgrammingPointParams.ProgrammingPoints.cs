/*
 * Declares the parameter and result objects that the host hands to programming-point hooks and
 * reads back from them. Classes built on BaseQuoteProgrammingPointParams carry the application
 * object and a quote through the base, while those built on BaseProgrammingPointParams carry only
 * the application object and keep any quote in their own properties. A hook reads the inputs and
 * sets the settable properties. The host then reads those same objects or the separate result
 * classes. None of the classes hold logic, so each unset bool reads false, each unset Guid
 * Guid.Empty and each unset reference null.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>A quote's row in the project grid; the hook may give the quote an icon or hide the row.</summary>
    public class BeforeAddOrUpdateQuoteInProjectGridParameters : BaseProgrammingPointParams
    {
        /// <summary>
        /// Neither argument is checked, so a null quote or row is stored as is.
        /// </summary>
        public BeforeAddOrUpdateQuoteInProjectGridParameters(clsApplicationObject appObject, ProjectGridDisplayQuoteInfo quote, iGRow row)
            : base(appObject)
        {
            Quote = quote;
            Row = row;
        }

        public ProjectGridDisplayQuoteInfo Quote { get; set; }
        public iGRow Row { get; set; }
    }

    public class FindWorkflowParams : BaseQuoteProgrammingPointParams
    {
        public FindWorkflowParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    /// <summary>
    /// Both properties start unset (false and null), so the caller sees Success false unless the
    /// hook sets it.
    /// </summary>
    public class FindWorkflowResults
    {
        public bool Success { get; set; }
        public Workflow WorkflowTemplate { get; set; }
    }

    /// <summary>The drawing the host writes to a DXF file; the hook may write it itself and skip the host's.</summary>
    public class DXFGenerationInfo
    {
        public PrimeContainerList PrimeContainers { get; set; }
        public ArrayList VisibilityLayers { get; set; }
        /// <summary>
        /// Starts false, so the host still writes its own DXF unless a hook sets this to true.
        /// </summary>
        public bool SkipStandardDXFGeneration { get; set; }
    }

    public class DXFGenerationParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// DXFGenerationInfo is a class, so the hook and the caller share one instance; whatever
        /// the hook sets on DXFInfo, such as SkipStandardDXFGeneration, is what the caller reads
        /// afterwards.
        /// </summary>
        public DXFGenerationParameters(clsApplicationObject appObject, clsQuotation quote, DXFGenerationInfo dxfInfo) : base(appObject, quote)
        {
            DXFInfo = dxfInfo;
        }

        public DXFGenerationInfo DXFInfo { get; set; }
    }

    public class BeforeQuoteOrderParameters : BaseQuoteProgrammingPointParams
    {
        public BeforeQuoteOrderParameters(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    public class AfterOrderQuoteValidationParams : BaseQuoteProgrammingPointParams
    {
        public AfterOrderQuoteValidationParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    /// <summary>The product groups the configurator offers for the quote's client.</summary>
    public partial class CustomConfiguratorProductGroupsSettings : BaseQuoteProgrammingPointParams
    {
        public CustomConfiguratorProductGroupsSettings(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }

        /// <summary>
        /// Lookups follow the comparer of whatever dictionary is assigned; the property is null
        /// until a caller sets it.
        /// </summary>
        public IDictionary<string, clsProductGroup> ProductGroupsByName { get; set; }
        public bool DebugMode { get; set; }
        /// <summary>
        /// Guid.Empty until assigned; the constructor does not take it from the quote.
        /// </summary>
        public Guid ClientID { get; set; }
    }

    public class AfterShippingAddressChangeInfo : BaseQuoteProgrammingPointParams
    {
        public AfterShippingAddressChangeInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }

        /// <summary>
        /// Null until assigned; the constructor sets neither this nor RefreshLines, so a hook
        /// should check both before use.
        /// </summary>
        public QuoteShippingInfo ShippingInfo { get; set; }
        /// <summary>The host's redraw of the quote's lines, which the hook may call.</summary>
        public Action<clsQuotation, bool> RefreshLines { get; set; }
    }

    public class ClientChangeInfo : BaseQuoteProgrammingPointParams
    {
        public ClientChangeInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }

        /// <summary>
        /// Guid.Empty until the caller sets it after construction.
        /// </summary>
        public Guid AfterClientID { get; set; }
    }

    public class NewQuoteInfo : BaseProgrammingPointParams
    {
        /// <summary>
        /// This class builds on BaseProgrammingPointParams, so the new quote is not handed to the
        /// base and lives only in NewQuote.
        /// </summary>
        public NewQuoteInfo(clsApplicationObject appObject, clsQuotation newQuote) : base(appObject)
        {
            NewQuote = newQuote;
        }

        public clsQuotation NewQuote { get; set; }
    }

    public class BeforeCloseQuoteInfo : BaseQuoteProgrammingPointParams
    {
        public BeforeCloseQuoteInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    public class BeforeQuoteSaveParameter : BaseQuoteProgrammingPointParams
    {
        public BeforeQuoteSaveParameter(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    public class CreateServiceOrderInfo : BaseProgrammingPointParams
    {
        /// <summary>
        /// Only the child quote is taken here, and it is not passed to the base; ParentQuote stays
        /// null unless the caller sets it afterwards.
        /// </summary>
        public CreateServiceOrderInfo(clsApplicationObject appObject, clsQuotation childQuote) : base(appObject)
        {
            ChildQuote = childQuote;
        }

        public clsQuotation ChildQuote { get; set; }
        /// <summary>The quote the service order is made from.</summary>
        public clsQuotation ParentQuote { get; set; }
    }

    public class AfterQuoteHeaderFieldValueChangeParam : BaseQuoteProgrammingPointParams
    {
        public AfterQuoteHeaderFieldValueChangeParam(clsApplicationObject appObject, clsQuotation quote, Control fieldChanged) : base(appObject, quote)
        {
            FieldChanged = fieldChanged;
        }

        public Control FieldChanged { get; set; }
        /// <summary>
        /// A plain flag here that starts false, unlike the Action of the same name on
        /// AfterShippingAddressChangeInfo.
        /// </summary>
        public bool RefreshLines { get; set; }
        /// <summary>The header is filling its fields for a quote, not the user changing one.</summary>
        public bool IsLoading { get; set; }
    }

    public class FilterClientShippingAddressParameters : BaseProgrammingPointParams
    {
        /// <summary>
        /// The DataSet is stored as passed, so the hook works on that same object.
        /// </summary>
        public FilterClientShippingAddressParameters(clsApplicationObject appObject, DataSet clientShippingAddresses) : base(appObject)
        {
            ClientShippingAddresses = clientShippingAddresses;
        }

        public DataSet ClientShippingAddresses { get; set; }
    }

    public class GetDefaultShippingBranchIdForQuoteParam : BaseQuoteProgrammingPointParams
    {
        public GetDefaultShippingBranchIdForQuoteParam(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }

        /// <summary>
        /// Starts as Guid.Empty, which is what the caller reads if the hook sets nothing.
        /// </summary>
        public Guid ShippingBranchId { get; set; }
    }

    public class AfterSetupChargeParams : BaseQuoteProgrammingPointParams
    {
        public AfterSetupChargeParams(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    /// <summary>
    /// Flags values are separate bits, so reasons combine: both failures give 1 | 2 = 3, and None
    /// (0) means no reason.
    /// </summary>
    [Flags]
    public enum CompanyInfoInvalidReasons
    {
        None = 0,
        IntegrationID2CannotBeDeleted = 1,
        Integration2IDAlreadyUsedForAnotherCompany = 2
    }

    /// <summary>A company's changed fields; a null field is unchanged.</summary>
    public class CompanyInfoChanges
    {
        public string CompanyName { get; set; }
        public string IntegrationID2 { get; set; }
    }

    public class ValidateCompanyInfoParams : BaseProgrammingPointParams
    {
        public ValidateCompanyInfoParams(clsApplicationObject appObject, CompanyInfoChanges companyFieldChanges, TwoStepCompanyDataList twoStepCompanyDataList) : base(appObject)
        {
            CompanyFieldChanges = companyFieldChanges;
            TwoStepCompanyDataList = twoStepCompanyDataList;
        }

        public CompanyInfoChanges CompanyFieldChanges { get; set; }
        public TwoStepCompanyDataList TwoStepCompanyDataList { get; set; }
    }

    /// <summary>Whether the company's changes may be saved, why not, and the values to save instead.</summary>
    public class ValidateCompanyInfoResults
    {
        /// <summary>
        /// Success starts false and InvalidReason None (0), so a hook that sets neither returns an
        /// unsuccessful result with no reason.
        /// </summary>
        public bool Success { get; set; }
        public CompanyInfoInvalidReasons InvalidReason { get; set; }
        public string CustomErrorMessage { get; set; }
        /// <summary>
        /// Created up front so a hook can set its fields without allocating one; those fields start
        /// null, which reads as unchanged.
        /// </summary>
        public CompanyInfoChanges CompanyChangesResult { get; set; } = new CompanyInfoChanges();
    }

    public class AfterLoadCompanyFormInfo : BaseProgrammingPointParams
    {
        public AfterLoadCompanyFormInfo(clsApplicationObject appObject, string integrationID2) : base(appObject)
        {
            IntegrationID2 = integrationID2;
        }

        public string IntegrationID2 { get; set; }
    }

    public class AfterLoadCompanyFormResult
    {
        /// <summary>
        /// Both start false, so the field stays editable and the group box shown unless a hook sets
        /// them.
        /// </summary>
        public bool IntegrationID2IsReadOnly { get; set; }
        public bool HideTwoStepMarkupGroupBox { get; set; }
    }

    /// <summary>
    /// Saved is 0, so it is the value of any DirtyStatus field or property left unset.
    /// </summary>
    public enum DirtyStatus { Saved, Dirty }

    public class BeforeRunCustomIntegrationData : BaseQuoteProgrammingPointParams
    {
        public BeforeRunCustomIntegrationData(clsApplicationObject appObject, clsQuotation quote, DirtyStatus quoteDirtyStatus) : base(appObject, quote)
        {
            QuoteDirtyStatus = quoteDirtyStatus;
        }

        public DirtyStatus QuoteDirtyStatus { get; set; }
    }

    public class RunCustomIntegrationData : BaseQuoteProgrammingPointParams
    {
        public RunCustomIntegrationData(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }

    public class GetCustomerCPMenuOptionsParameters : BaseProgrammingPointParams
    {
        public GetCustomerCPMenuOptionsParameters(clsApplicationObject appObject) : base(appObject) { }
    }

    /// <summary>A customer menu entry about to run: the client's open quotes and its quote operations.</summary>
    public class BeforeCustomMenuOptionClickEventInfo : BaseProgrammingPointParams
    {
        public BeforeCustomMenuOptionClickEventInfo(clsApplicationObject appObject, CustomerCPMenuOption customMenuOption, List<clsQuotation> currentQuotes) : base(appObject)
        {
            CustomMenuOption = customMenuOption;
            CurrentQuotes = currentQuotes;
        }

        public CustomerCPMenuOption CustomMenuOption { get; set; }
        public List<clsQuotation> CurrentQuotes { get; set; }
        /// <summary>The client's WeltaRia.SimpleQuoteOperations (that assembly builds on this one).</summary>
        public dynamic SimpleQuoteOperations { get; set; }
    }

    public class AfterCustomMenuOptionClickEventInfo : BaseProgrammingPointParams
    {
        public AfterCustomMenuOptionClickEventInfo(clsApplicationObject appObject) : base(appObject) { }

        /// <summary>
        /// Starts as an empty list, so a hook can add IDs without a null check; the caller reads it
        /// afterwards.
        /// </summary>
        public List<Guid> IDsOfQuotesCreated { get; set; } = new List<Guid>();
    }
}
