using System.Collections.Generic;
using System.Data;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// The quote, line, company, workflow and custom menu hooks a customer's programming points
    /// override (GarvaFen's); by default each lets the host go on as it would without them.
    /// </summary>
    public abstract partial class AProgrammingPoints
    {
        /// <summary>Before a quote's row is shown in the project grid; returning false keeps it out.</summary>
        public virtual bool BeforeAddOrUpdateQuoteInProjectGrid(BeforeAddOrUpdateQuoteInProjectGridParameters param) { return true; }
        /// <summary>Whether a workflow starts when the quote is ordered; by default none does.</summary>
        public virtual bool OrderStartWorkflow(OrderStartWorkflowParams param) { return false; }
        /// <summary>The workflow template a started workflow uses; by default none is found.</summary>
        public virtual FindWorkflowResults FindWorkflow(FindWorkflowParams parameters) { return new FindWorkflowResults(); }
        public virtual void BeforeDXFGeneration(DXFGenerationParameters param) { }
        public virtual bool BeforeQuoteOrder(BeforeQuoteOrderParameters param) { return true; }
        public virtual bool AfterOrderQuoteValidation(AfterOrderQuoteValidationParams param) { return true; }
        /// <summary>Lets the customer choose the quote's base and associated product groups; by default they stay.</summary>
        public virtual void SetCustomConfiguratorProductGroups(CustomConfiguratorProductGroupsSettings customProductGroupSettings) { }
        public virtual bool AfterShippingAddressChange(AfterShippingAddressChangeInfo Param) { return true; }
        public virtual bool AfterClientChange(ClientChangeInfo Param) { return true; }
        public virtual bool AfterNewQuote(NewQuoteInfo newQuoteInfo) { return true; }
        public virtual bool BeforeQuoteOpen(clsQuotation oQuote, clsApplicationObject oAppObject) { return true; }
        public virtual bool AfterQuoteOpen(clsQuotation oQuote, clsApplicationObject oAppObject) { return true; }
        public virtual bool BeforeQuoteLeadTime(clsQuotation oQuote, clsApplicationObject oAppObject) { return true; }
        public virtual void BeforeCloseQuote(BeforeCloseQuoteInfo closeQuoteInfo) { }
        public virtual bool BeforeQuoteSave(BeforeQuoteSaveParameter param) { return true; }
        public virtual bool AfterQuoteCopy(AfterQuoteCopyOrAlternateInfo Params) { return true; }
        public virtual bool BeforeCopyLIToQuote(CopyLineItemInfo Param) { return true; }
        public virtual bool AfterCopyLIToQuote(CopyLineItemInfo Param) { return true; }
        public virtual bool AfterCopyLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsLineItemMaster oNewLIM, clsApplicationObject oAppObject) { return true; }
        public virtual bool AfterCopyLineItemForReal(CopyLineItemInfo copyLineItemInfo) { return true; }
        public virtual bool BeforeServiceOrderSave(CreateServiceOrderInfo Param) { return true; }
        /// <summary>After a quote header field changes; RefreshLines set redraws the lines.</summary>
        public virtual bool AfterQuoteHeaderFieldValueChange(AfterQuoteHeaderFieldValueChangeParam oParam) { return true; }
        /// <summary>The client's shipping addresses offered for the quote; by default all of them.</summary>
        public virtual DataSet FilterClientShippingAddress(FilterClientShippingAddressParameters param) { return param.ClientShippingAddresses; }
        /// <summary>Sets the shipping branch in ShippingBranchId; returns whether it did. By default it doesn't.</summary>
        public virtual bool GetDefaultShippingBranchIdForQuote(GetDefaultShippingBranchIdForQuoteParam param) { return false; }
        /// <summary>Lets the customer colour a line; returns whether it set Style. By default the line keeps its colours.</summary>
        public virtual bool GetLineItemStyle(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsLineItem oSelectedLI, clsApplicationObject oAppObject, ref LineItemStyle Style) { return false; }
        public virtual void AfterNewSetupCharge(AfterSetupChargeParams param) { }
        public virtual void AfterEditSetupCharge(AfterSetupChargeParams param) { }
        public virtual void AfterDeleteSetupCharge(AfterSetupChargeParams param) { }
        /// <summary>Checks a company's changes before they are saved; by default they are valid.</summary>
        public virtual ValidateCompanyInfoResults ValidateCompany(ValidateCompanyInfoParams param) { return new ValidateCompanyInfoResults { Success = true }; }
        public virtual AfterLoadCompanyFormResult AfterLoadCompanyForm(AfterLoadCompanyFormInfo param) { return new AfterLoadCompanyFormResult(); }
        /// <summary>Whether the quote's custom integration button shows; by default it doesn't.</summary>
        public virtual bool CustomIntegrationButtonVisible(clsApplicationObject appObject) { return false; }
        public virtual bool CustomIntegrationButtonEnabled(clsApplicationObject appObject, clsQuotation quote) { return false; }
        public virtual bool BeforeRunCustomIntegration(BeforeRunCustomIntegrationData beforeRunCustomIntegrationParam) { return true; }
        public virtual void RunCustomIntegration(RunCustomIntegrationData param) { }
        /// <summary>The entries the customer adds to the client's customer menu; by default none.</summary>
        public virtual List<CustomerCPMenuOption> GetCustomMenuOptions(GetCustomerCPMenuOptionsParameters parameters) { return new List<CustomerCPMenuOption>(); }
        /// <summary>Before a customer menu entry runs; returning false stops it.</summary>
        public virtual bool BeforeCustomMenuOptionClickEvent(BeforeCustomMenuOptionClickEventInfo parameters) { return true; }
        /// <summary>After a customer menu entry ran; the quotes it created are added to IDsOfQuotesCreated.</summary>
        public virtual void AfterCustomMenuOptionClickEvent(AfterCustomMenuOptionClickEventInfo parameters) { }
    }
}
