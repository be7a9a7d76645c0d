using System;
using System.Collections.Generic;
using PrineDex;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace GarvaFen.Tests
{
    /// <summary>The rules 044's hooks apply to the data the client hands them.</summary>
    public class ProgrammingPointsTests
    {
        readonly ProgrammingPoints m_oPoints = new ProgrammingPoints();
        readonly clsApplicationObject m_oAppObject = new clsApplicationObject { User = new clsUser() };

        ValidateCompanyInfoResults Validate(string name, string integrationID2)
        {
            TwoStepCompanyDataList oCompanies = new TwoStepCompanyDataList { new TwoStepCompanyData { CompanyIntegrationID2 = "NORTH1" } };
            return m_oPoints.ValidateCompany(new ValidateCompanyInfoParams(m_oAppObject, new CompanyInfoChanges { CompanyName = name, IntegrationID2 = integrationID2 }, oCompanies));
        }

        [Fact]
        public void ACompanysSecondIntegrationIDAndNameAreCheckedBeforeTheyAreSaved()
        {
            ValidateCompanyInfoResults oResult = Validate(null, "south2");
            Assert.True(oResult.Success);
            Assert.Equal("SOUTH2", oResult.CompanyChangesResult.IntegrationID2);

            Assert.Equal(CompanyInfoInvalidReasons.Integration2IDAlreadyUsedForAnotherCompany, Validate(null, "north1").InvalidReason);
            Assert.Equal(CompanyInfoInvalidReasons.Integration2IDAlreadyUsedForAnotherCompany, Validate(null, "so-uth").InvalidReason);
            Assert.Equal(CompanyInfoInvalidReasons.IntegrationID2CannotBeDeleted, Validate(null, string.Empty).InvalidReason);
            m_oAppObject.User.Manufacturer = true;
            Assert.True(Validate(null, string.Empty).Success);

            oResult = Validate(new string('a', 51), null);
            Assert.False(oResult.Success);
            Assert.Equal("The company name needs to be 50 characters or less.", oResult.CustomErrorMessage);
            Assert.True(Validate(new string('a', 50), null).Success);
        }

        [Fact]
        public void DelayedReleaseStartsOnlyWithNoQuoteOpen()
        {
            List<clsQuotation> oOpen = new List<clsQuotation> { new clsQuotation() };
            string sMessage = MessageBoxCloser.Run(() => Assert.False(m_oPoints.BeforeCustomMenuOptionClickEvent(
                new BeforeCustomMenuOptionClickEventInfo(m_oAppObject, new CustomerCPMenuOption { Name = "Delayed Release" }, oOpen))));
            Assert.Equal("Please close any open quotes before activating the Delayed Release form.", sMessage);

            Assert.True(m_oPoints.BeforeCustomMenuOptionClickEvent(new BeforeCustomMenuOptionClickEventInfo(m_oAppObject, new CustomerCPMenuOption { Name = "Delayed Release" }, new List<clsQuotation>())));
            Assert.True(m_oPoints.BeforeCustomMenuOptionClickEvent(new BeforeCustomMenuOptionClickEventInfo(m_oAppObject, new CustomerCPMenuOption { Name = "Edit Discounts..." }, oOpen)));
        }

        [Fact]
        public void ALineIsCopiedOnlyIntoAQuoteSharingOneOfItsProductGroups()
        {
            clsQuotation oQuote = new clsQuotation { AssociatedProductGroups = new List<string> { "Windows", "Doors" } };
            clsLineItemMaster oLine = new clsLineItemMaster();
            oLine.AssociatedProductGroups.Add("Trim");
            string sMessage = MessageBoxCloser.Run(() => Assert.False(m_oPoints.BeforeCopyLIToQuote(new CopyLineItemInfo(m_oAppObject, oQuote, oLine, null, true))));
            Assert.Equal("The line you are trying to copy is incompatible with the product groups you’ve selected in the target quote.", sMessage);

            oLine.AssociatedProductGroups.Add("Doors");
            Assert.True(m_oPoints.BeforeCopyLIToQuote(new CopyLineItemInfo(m_oAppObject, oQuote, oLine, null, true)));
        }

        [Fact]
        public void ACopiedDoorLineKeepsItsStopAndReopensTheDelayedReleaseOfDoors()
        {
            clsQuotation oQuote = new clsQuotation();
            oQuote.ExtraFields[5] = ((int)(DelayedReleaseQuoteCompletedFlag.DRDoorsCompleted | DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted)).ToString();
            clsLineItemMaster oLine = new clsLineItemMaster { StopType = StopTypeEnum.LineCanceled };
            clsLineItemMaster oCopy = new clsLineItemMaster();
            clsLineItem oDoor = new clsLineItem();
            oDoor.ExtraFields[10] = "DS";
            oCopy.LineItems.Add(oDoor);

            m_oPoints.AfterCopyLineItem(oQuote, oLine, oCopy, m_oAppObject);

            Assert.Equal(StopTypeEnum.LineCanceled, oCopy.StopType);
            Assert.Equal(((int)DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted).ToString(), oQuote.ExtraFields[5]);
            // A second door line leaves the cleared flag cleared.
            m_oPoints.AfterCopyLineItem(oQuote, oLine, oCopy, m_oAppObject);
            Assert.Equal(((int)DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted).ToString(), oQuote.ExtraFields[5]);
        }

        [Fact]
        public void OnlyASavedQuoteIsExported()
        {
            string sMessage = MessageBoxCloser.Run(() => Assert.False(m_oPoints.BeforeRunCustomIntegration(new BeforeRunCustomIntegrationData(m_oAppObject, new clsQuotation(), DirtyStatus.Dirty))));
            Assert.Equal("There are changes on current quote. Please first save quote then Export BOM.", sMessage);
            Assert.True(m_oPoints.BeforeRunCustomIntegration(new BeforeRunCustomIntegrationData(m_oAppObject, new clsQuotation(), DirtyStatus.Saved)));
        }
    }
}
