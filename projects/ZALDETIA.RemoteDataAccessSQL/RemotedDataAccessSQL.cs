/*
 * Wraps quote, line item, client group, configurator version, log, archive and quote-lock data
 * calls behind one rule for token failures. Most members call SetContext and then make the call,
 * either on m_oDataAccess or through a same-named method ending in P. They then ask InvalidToken.
 * If it reports true, InitializeRemoteComponent(true) runs and the same call is made once more
 * with the same arguments. A second true ends in the exception built by
 * CommonFunctions.CreateInvalidTokenMessageException. Several overloads have no logic of their own
 * and forward to a fuller overload with fixed defaults, and GetVersionID forwards to
 * m_oRemoteDataAccessSQL with neither the SetContext step nor the token check.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.IDataAccess;
using TormeVex;
using TormeVex.Security;
using TormeVex.NameValue;
using TormeVex.ConfigManagement;
using TormeVex.Quotation;
using TormeVex.ResourceScheduling;
using ZALDETIA.ResourceSchedulingBusinessLogic;
using ZALDETIA.UserManagement;
using ZALDETIA.UserObjectTracking;
using ZALDETIA.RemoteDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemotedDataAccessSQL : ARemoteDataAccessSQL, IUserManagementDataAccess
	{
		#region Methods

		/// <summary>
		/// Removes a client-to-custom-group link by groupID through m_oDataAccess; as a void call
		/// it is simply issued again after reinitialization, with no result to carry between
		/// attempts.
		/// </summary>
		public override void DeleteClientToCustomGroup(Guid groupID)
		{
			// SetContext runs before the first attempt only; the retry path calls
			// InitializeRemoteComponent(true) and does not call SetContext again.
			SetContext();
			this.m_oDataAccess.DeleteClientToCustomGroup(groupID);
			// InvalidToken is read only after the call returns; exceptions thrown by the call are
			// not caught here, so they skip the retry and reach the caller directly.
			if (this.InvalidToken())
			{
				// Reinitialization happens at most once per method call, which caps every member
				// at two attempts.
				this.InitializeRemoteComponent(true);
				this.m_oDataAccess.DeleteClientToCustomGroup(groupID);
				// A second rejected token ends the method with an exception rather than a silent
				// return.
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// All seven group values go to m_oDataAccess unchanged, and the retry resends exactly the
		/// same seven arguments.
		/// </summary>
		public override void UpdateClientGroupValues(Guid groupID, string groupBackendName, string groupType, bool excludeFromVendorExport, int groupHierarchyID, string integrationID, string integrationID2)
		{
			SetContext();
			this.m_oDataAccess.UpdateClientGroupValues(groupID, groupBackendName, groupType, excludeFromVendorExport, groupHierarchyID, integrationID, integrationID2);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.m_oDataAccess.UpdateClientGroupValues(groupID, groupBackendName, groupType, excludeFromVendorExport, groupHierarchyID, integrationID,  integrationID2);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}			
		}

        /// <summary>
        /// Deletes a custom client group by groupID with the same single retry as
        /// DeleteClientToCustomGroup; nothing is returned to the caller.
        /// </summary>
        public override void DeleteCustomClientGroup(Guid groupID)
        {
            SetContext();
            this.m_oDataAccess.DeleteCustomClientGroup(groupID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                this.m_oDataAccess.DeleteCustomClientGroup(groupID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
        }

        /// <summary>
        /// retValue from the first attempt is overwritten by the retry, so the caller sees only the
        /// answer produced after reinitialization.
        /// </summary>
        public override bool HasActiveClientGroupings()
        {
            SetContext();
            bool retValue = this.m_oDataAccess.HasActiveClientGroupings();
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.m_oDataAccess.HasActiveClientGroupings();
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }        
        #region Price Lock Code
        /// <summary>
        /// The nullable DefaultValue is passed to m_oDataAccess untouched on both attempts; this
        /// method returns whatever int? the last attempt produced, null included.
        /// </summary>
        public override int? GetLockPricesForXDaysFromQuoteCreation(Guid ClientID, int? DefaultValue)
        {
            SetContext();
            int? retValue = this.m_oDataAccess.GetLockPricesForXDaysFromQuoteCreation(ClientID, DefaultValue);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = m_oDataAccess.GetLockPricesForXDaysFromQuoteCreation(ClientID, DefaultValue);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Same shape as the day-count lookup above, but for a DateTime; DefaultValue goes through
        /// unchanged on both attempts.
        /// </summary>
        public override System.DateTime GetPriceLockClearDate(Guid ClientID, DateTime DefaultValue)
        {
            SetContext();
            DateTime retValue = this.m_oDataAccess.GetPriceLockClearDate(ClientID, DefaultValue);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.m_oDataAccess.GetPriceLockClearDate(ClientID, DefaultValue);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }
        #endregion

        /// <summary>
        /// Unlike the group methods, the work is done by DeleteQuoteP rather than m_oDataAccess,
        /// and its bool comes from whichever attempt ran last.
        /// </summary>
        public override bool DeleteQuote(Guid QuoteID)
		{
			SetContext();
			bool retValue = this.DeleteQuoteP(QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.DeleteQuoteP(QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Both IDs go to DeleteLineItemMasterP in the same order on each attempt, with the line
		/// item master ID first and QuoteID second.
		/// </summary>
		public override bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID)
		{
			SetContext();
			bool retValue = this.DeleteLineItemMasterP(oIMid, QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.DeleteLineItemMasterP(oIMid, QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Because oQD is passed by ref, the retry starts from whatever object the first attempt
		/// left in the caller's variable, and the caller ends up with the object from the last
		/// attempt.
		/// </summary>
		public override bool LoadQuote(ref clsQuotation oQD)
		{
			SetContext();
			bool retValue = this.LoadQuoteP(ref oQD);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LoadQuoteP(ref oQD);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

        /// <summary>
        /// Holds no retry logic itself; token handling comes from the LoadQuote(ref) overload it
        /// forwards to.
        /// </summary>
        public override bool LoadQuoteWithoutLineInformation(ref clsQuotation oQD)
        {
            //no difference for sql remoting
            return this.LoadQuote(ref oQD);
        }


		/// <summary>
		/// Version is passed to LoadQuoteP on both attempts; the same ref rule for oQD applies as
		/// in the single-argument overload.
		/// </summary>
		public override bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version)
		{
			SetContext();
			bool retValue = this.LoadQuoteP(ref oQD, Version);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LoadQuoteP(ref oQD, Version);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Loads by QuoteNumber rather than by an ID; oQD is still by ref, so either attempt can
		/// replace the caller's variable.
		/// </summary>
		public override bool LoadQuote(ref clsQuotation oQD, string QuoteNumber)
		{
			SetContext();
			bool retValue = this.LoadQuoteP(ref oQD, QuoteNumber);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LoadQuoteP(ref oQD, QuoteNumber);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Returns the QuoteRelationShipList exactly as LoadChildQuotesP built it on the last
		/// attempt.
		/// </summary>
		public override QuoteRelationShipList LoadChildQuotes(Guid QuoteID)
		{
			SetContext();
			QuoteRelationShipList retValue = this.LoadChildQuotesP(QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LoadChildQuotesP(QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Looks up one parent-child pairing; ParentQuoteID goes first and ChildQuoteID second on
		/// both attempts.
		/// </summary>
		public override QuoteRelationShip LoadChildQuote(Guid ParentQuoteID, Guid ChildQuoteID)
		{
			SetContext();
			QuoteRelationShip retValue = this.LoadChildQuoteP(ParentQuoteID, ChildQuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LoadChildQuoteP(ParentQuoteID, ChildQuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}
	
		/// <summary>
		/// Mirror of LoadChildQuotes for the other direction, reached through LoadParentQuotesP.
		/// </summary>
		public override QuoteRelationShipList LoadParentQuotes(Guid QuoteID)
		{
			SetContext();
			QuoteRelationShipList retValue = this.LoadParentQuotesP(QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LoadParentQuotesP(QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;		
		}

		/// <summary>
		/// Shortest overload: passes Guid.Empty as quoteHistoryID, which then picks up the further
		/// defaults of the next overload.
		/// </summary>
		public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM)
		{
			return this.AddSmartLineItemMaster(QuoteID, oIM, Guid.Empty);
		}

		/// <summary>
		/// Fills in ForceSaveAllLines as false, no last-modified time, no history action override
		/// and QuoteHashCodeTypeVersion.Version1; for example, a call with only QuoteID and oIM
		/// ends up as (QuoteID, oIM, Guid.Empty, false, null, null, Version1).
		/// </summary>
		public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID)
		{
			return this.AddSmartLineItemMaster(QuoteID, oIM, quoteHistoryID, false, null, null
                , WeltaRia.WebCommon.QuoteHashCodeTypeVersion.Version1);
		}

        /// <summary>
        /// The one AddSmartLineItemMaster overload that does the work; all seven arguments go to
        /// AddSmartLineItemMasterP unchanged on each attempt, including the nullable ones.
        /// </summary>
        public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, CommonLibrary.Quotation.HistoryAction? overrideHistoryAction, WeltaRia.WebCommon.QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion)
		{
			SetContext();
			bool retValue = this.AddSmartLineItemMasterP(QuoteID, oIM, quoteHistoryID, ForceSaveAllLines, quoteLastModified
                , overrideHistoryAction, quoteHashCodeTypeVersion);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.AddSmartLineItemMasterP(QuoteID, oIM, quoteHistoryID, ForceSaveAllLines, quoteLastModified
                    , overrideHistoryAction, quoteHashCodeTypeVersion);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Existence check through LineItemMasterExistsP; a true or false from the first attempt is
		/// discarded when the token was rejected.
		/// </summary>
		public override bool LineItemMasterExists( Guid lineItemMasterID)
		{
			SetContext();
			bool retValue = this.LineItemMasterExistsP(lineItemMasterID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LineItemMasterExistsP(lineItemMasterID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;		
		}
		
		/// <summary>
		/// The initial Guid.Empty is overwritten by the out call, and the history ID it receives is
		/// then dropped; only the bool reaches the caller.
		/// </summary>
		public override bool AddSmartQuote(clsQuotation oQD, Guid gUserID)
		{
            Guid quoteHistoryID = Guid.Empty;
            return this.AddSmartQuote(oQD, gUserID, out quoteHistoryID);
		}

        /// <summary>
        /// Forwards to the six-argument overload with no history action override and discards
        /// wasLikelyFirstSave and both timestamps, so only quoteHistoryID reaches the caller. The
        /// result is true whenever that call returns, so a failure shows up only as an exception.
        /// </summary>
        public override bool AddSmartQuote(clsQuotation oQD, Guid gUserID, out Guid quoteHistoryID)
        {
            bool wasLikelyFirstSave;
            DateTime quoteLastModified, existingQuoteLastModified;

            this.AddSmartQuote(oQD, null, out quoteHistoryID, out wasLikelyFirstSave, out quoteLastModified, out existingQuoteLastModified);

            return true;
        }

        /// <summary>
        /// All four out values are assigned by AddSmartQuoteP; when the retry runs it assigns them
        /// again, so the caller sees only the second attempt's values.
        /// </summary>
        public override void AddSmartQuote(clsQuotation oQD, TormeVex.Quotation.HistoryAction? overrideHistoryAction
            , out Guid quoteHistoryID, out bool wasLikelyFirstSave, out DateTime quoteLastModified, out DateTime existingQuoteLastModified)
        {
            SetContext();
            this.AddSmartQuoteP(oQD, overrideHistoryAction, out quoteHistoryID, out wasLikelyFirstSave
                                , out quoteLastModified, out existingQuoteLastModified);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                this.AddSmartQuoteP(oQD, overrideHistoryAction, out quoteHistoryID, out wasLikelyFirstSave
                                   , out quoteLastModified, out existingQuoteLastModified);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
        }

        /// <summary>
        /// Discards the history ID from the out overload and returns only its bool.
        /// </summary>
        public override bool AddQuote(clsQuotation oQD)
		{
			Guid quoteHistoryID = Guid.Empty;
			return this.AddQuote(oQD, out quoteHistoryID);
		}

        
        /// <summary>
        /// quoteHistoryID is set by AddQuoteP on each attempt, so after a retry it holds the value
        /// from the second one.
        /// </summary>
        public override bool AddQuote(clsQuotation oQD, out Guid quoteHistoryID)
		{
			SetContext();
			bool retValue = this.AddQuoteP(oQD, out quoteHistoryID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.AddQuoteP(oQD, out quoteHistoryID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Shortcut that drops the history ID; token handling lives in the out overload below.
		/// </summary>
		public override bool EditQuote(clsQuotation oQD)
		{
			Guid quoteHistoryID = Guid.Empty;
			return this.EditQuote(oQD, out quoteHistoryID);
		}

		/// <summary>
		/// Saves through EditQuoteP; both the out ID and the bool come from the last attempt.
		/// </summary>
		public override bool EditQuote(clsQuotation oQD, out Guid quoteHistoryID)
		{
			SetContext();
			bool retValue = this.EditQuoteP(oQD, out quoteHistoryID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.EditQuoteP(oQD, out quoteHistoryID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Drops the history ID in the same way, keeping DeleteMissingLines as given.
		/// </summary>
		public override bool EditQuote(clsQuotation oQD, bool DeleteMissingLines)
		{
			Guid quoteHistoryID = Guid.Empty;
			return this.EditQuote(oQD, DeleteMissingLines, out quoteHistoryID);
		}

		/// <summary>
		/// DeleteMissingLines is passed on unchanged on both attempts; its effect is decided by
		/// EditQuoteP, not here.
		/// </summary>
		public override bool EditQuote(clsQuotation oQD, bool DeleteMissingLines, out Guid quoteHistoryID)
		{
			SetContext();
			bool retValue = this.EditQuoteP(oQD, DeleteMissingLines, out quoteHistoryID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.EditQuoteP(oQD, DeleteMissingLines, out quoteHistoryID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Nothing is returned; lineItemMaster and both flags go to LoadChildLineItemMastersP
		/// unchanged on each attempt.
		/// </summary>
		public override void LoadChildLineItemMasters(clsLineItemMaster lineItemMaster, bool loadChildrenofChild, bool respectDataLoadedFlag)
		{
			SetContext();
			this.LoadChildLineItemMastersP(lineItemMaster, loadChildrenofChild, respectDataLoadedFlag);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.LoadChildLineItemMastersP(lineItemMaster, loadChildrenofChild, respectDataLoadedFlag);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// Takes the target list and the parent ID separately instead of a line item master object;
		/// both attempts receive the same childLineItemMasters argument, with nothing cleared
		/// between them.
		/// </summary>
		public override void LoadChildLineItemMasters(LineItemMasterList childLineItemMasters, Guid lineItemMasterID, bool loadChildrenofChild, bool respectDataLoadedFlag)
		{
			SetContext();
            this.LoadChildLineItemMastersP(childLineItemMasters, lineItemMasterID, loadChildrenofChild, respectDataLoadedFlag);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.LoadChildLineItemMastersP(childLineItemMasters, lineItemMasterID, loadChildrenofChild, respectDataLoadedFlag);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// Returns the bool that LineItemMasterHasChildrenP gave on the last attempt.
		/// </summary>
		public override bool LineItemMasterHasChildren(Guid lineItemMasterID)
		{
			SetContext();
			bool retValue = this.LineItemMasterHasChildrenP(lineItemMasterID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue = this.LineItemMasterHasChildrenP(lineItemMasterID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Void overload in which oIM is by ref, so either attempt can replace the variable the
		/// caller passed.
		/// </summary>
		public override void LoadLineItemMaster(ref clsLineItemMaster oIM)
		{
			SetContext();
			this.LoadLineItemMasterP(ref oIM);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.LoadLineItemMasterP(ref oIM);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// With a QuoteID, the same load also returns a bool taken from the last attempt; oIM keeps
		/// the ref behaviour of the overload above.
		/// </summary>
		public override bool LoadLineItemMaster(ref clsLineItemMaster oIM, Guid QuoteID)
		{
			SetContext();
			bool retValue=this.LoadLineItemMasterP(ref oIM, QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.LoadLineItemMasterP(ref oIM, QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;		
		}

		/// <summary>
		/// Returns the error text for the quote exactly as GetQuoteErrorMessageP gives it, null
		/// included.
		/// </summary>
		public override string GetQuoteErrorMessage(Guid QuoteID)
		{
			SetContext();
			string retValue=this.GetQuoteErrorMessageP(QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetQuoteErrorMessageP(QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// Clears by writing QuoteErrors.None with a null message through
		/// UpdateQuoteErrorStatusAndMessage; this method calls neither SetContext nor InvalidToken
		/// itself.
		/// </summary>
		public override void ClearQuoteError(Guid QuoteID)
		{
			this.UpdateQuoteErrorStatusAndMessage(QuoteID, QuoteErrors.None, null);
		}

		/// <summary>
		/// Flag and FlagMessage are written as given through SetQuoteFlagP; a retry writes the same
		/// pair again.
		/// </summary>
		public override void SetQuoteFlag(Guid QuoteID, QuoteFlags Flag, string FlagMessage)
		{
			SetContext();
			this.SetQuoteFlagP(QuoteID, Flag, FlagMessage);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.SetQuoteFlagP(QuoteID, Flag, FlagMessage);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// Flag and FlagMessage are ref, so ViewQuoteFlagP can fill them as outputs; after a retry
		/// they hold what the second attempt left, starting from what the first attempt wrote.
		/// </summary>
		public override void ViewQuoteFlag(Guid QuoteID, ref QuoteFlags Flag, ref string FlagMessage)
		{
			SetContext();
			this.ViewQuoteFlagP(QuoteID, ref Flag, ref FlagMessage);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.ViewQuoteFlagP(QuoteID, ref Flag, ref FlagMessage);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// Clears through ClearQuoteFlagP, whereas ClearQuoteError goes through the general error
		/// update call.
		/// </summary>
		public override void ClearQuoteFlag(Guid QuoteID)
		{
			SetContext();
			this.ClearQuoteFlagP(QuoteID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.ClearQuoteFlagP(QuoteID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// Returns the NameGUID from GetLimitedClientInfoP for one clientID, taken from the last
		/// attempt.
		/// </summary>
		public override NameGUID GetLimitedClientInfo(Guid clientID)
		{
			SetContext();
			NameGUID retValue=this.GetLimitedClientInfoP(clientID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetLimitedClientInfoP(clientID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

		/// <summary>
		/// The client list comes from GetAllClientsForUserP keyed by UserID and is returned from
		/// the last attempt.
		/// </summary>
		public override NameGUIDList GetAllClientsForUser(Guid UserID, bool bManufacturer)
		{
			SetContext();
			NameGUIDList retValue=this.GetAllClientsForUserP(UserID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetAllClientsForUserP(UserID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}
		
		/// <summary>
		/// Only VersionID goes to GetVersionInfoP; ClassToLoad is stamped on the result afterwards.
		/// </summary>
		public override ConfiguratorStruct GetVersionInfo(Guid VersionID, ConfiguratorClasses ClassToLoad)
		{
			SetContext();
			ConfiguratorStruct retValue=this.GetVersionInfoP(VersionID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetVersionInfoP(VersionID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			// This is set after the retry block, so it applies to whichever attempt supplied
			// retValue.
			retValue.ClassToLoad = ClassToLoad;
			return retValue;	
		}

		/// <summary>
		/// Forwards straight to m_oRemoteDataAccessSQL.GetVersionID and returns its Guid, with no
		/// SetContext step and no InvalidToken retry, unlike its neighbours.
		/// </summary>
		public override Guid GetVersionID(int pkVersion, TormeVex.ConfiguratorTypes configuratorType)
		{			
			return this.m_oRemoteDataAccessSQL.GetVersionID(pkVersion, configuratorType);
		}

		/// <summary>
		/// Takes no arguments and returns the list from the last attempt of GetLimitedMachineListP.
		/// </summary>
		public override GuidNameList GetLimitedMachineList()
		{
			SetContext();
			GuidNameList retValue=this.GetLimitedMachineListP();
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetLimitedMachineListP();
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}		

        /// <summary>
        /// The same search object goes to both attempts of GetTokenRemotingMessageLogForDisplayP.
        /// </summary>
        public override TokenRemotingMessageLogDisplayList GetTokenRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search)
        {
            SetContext();
            TokenRemotingMessageLogDisplayList retValue = this.GetTokenRemotingMessageLogForDisplayP(search);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetTokenRemotingMessageLogForDisplayP(search);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Same shape as the token log lookup above, but for exception log entries.
        /// </summary>
        public override ExceptionRemotingMessageLogDisplayList GetExceptionRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search)
        {
            SetContext();
            ExceptionRemotingMessageLogDisplayList retValue = this.GetExceptionRemotingMessageLogForDisplayP(search);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetExceptionRemotingMessageLogForDisplayP(search);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Returns the list of strings from GetArchiveUsersP for the given source; the list from a
        /// rejected attempt is dropped.
        /// </summary>
        public override List<string> GetArchiveUsers(ArchiveLogViewSource source)
        {
            SetContext();
            List<string> retValue = this.GetArchiveUsersP(source);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetArchiveUsersP(source);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Both search and source go to GetArchiveApplicationErrorsP in that order on each attempt.
        /// </summary>
        public override ArchiveApplicationErrorList GetArchiveApplicationErrors(ArchiveLogSearch search, ArchiveLogViewSource source)
        {
            SetContext();
            ArchiveApplicationErrorList retValue = this.GetArchiveApplicationErrorsP(search, source);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetArchiveApplicationErrorsP(search, source);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Parallel to GetArchiveApplicationErrors, with the same (search, source) argument order.
        /// </summary>
        public override ArchiveDMOAutomationErrorList GetArchiveDMOAutomationErrors(ArchiveLogSearch search, ArchiveLogViewSource source)
        {
            SetContext();
            ArchiveDMOAutomationErrorList retValue = this.GetArchiveDMOAutomationErrorsP(search, source);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetArchiveDMOAutomationErrorsP(search, source);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// One of two GetRemotingMessageLogForDisplay overloads; the static type of search decides
        /// which GetRemotingMessageLogForDisplayP overload the compiler binds, here the audit one.
        /// </summary>
        public override AuditRemotingMessageLogDisplayList GetRemotingMessageLogForDisplay(AuditRemotingMessageLogSearch search)
		{
			SetContext();
			AuditRemotingMessageLogDisplayList retValue=this.GetRemotingMessageLogForDisplayP(search);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetRemotingMessageLogForDisplayP(search);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

        /// <summary>
        /// Function-log counterpart; the FunctionRemotingMessageLogSearch argument type selects the
        /// matching P overload at compile time.
        /// </summary>
        public override FunctionRemotingMessageLogDisplayList GetRemotingMessageLogForDisplay(FunctionRemotingMessageLogSearch search)
		{
			SetContext();
            FunctionRemotingMessageLogDisplayList retValue=this.GetRemotingMessageLogForDisplayP(search);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetRemotingMessageLogForDisplayP(search);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

        /// <summary>
        /// Keyed by an int ID rather than a Guid, unlike most lookups here; the detail list from
        /// the last attempt is returned.
        /// </summary>
        public override BaseRemotingMessageLogDetailDisplayList GetRemotingMessageLogDetailForDisplay(int ID)
		{
			SetContext();
            BaseRemotingMessageLogDetailDisplayList retValue=this.GetRemotingMessageLogDetailForDisplayP(ID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				retValue=this.GetRemotingMessageLogDetailForDisplayP(ID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return retValue;
		}

        /// <summary>
        /// Both the hash code type and LineItemMasterID go to GetLineItemMasterHashCodeP; the
        /// string from the last attempt is returned.
        /// </summary>
        public override string GetLineItemMasterHashCode(LineItemMasterHashCodeTypes type, Guid LineItemMasterID)
        {
            SetContext();
            string retVal = this.GetLineItemMasterHashCodeP(type, LineItemMasterID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retVal = this.GetLineItemMasterHashCodeP(type, LineItemMasterID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }

            return retVal;
        }

        /// <summary>
        /// Sets the sent flag for one line item master; the quote-level variant follows below.
        /// </summary>
        public override void UpdateLineItemMasterSentToBackendSystem(Guid lineItemMasterID,bool sentToBackendSystem)
		{
			SetContext();
			this.UpdateLineItemMasterSentToBackendSystemP(lineItemMasterID, sentToBackendSystem);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.UpdateLineItemMasterSentToBackendSystemP(lineItemMasterID, sentToBackendSystem);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
            }
        }

        /// <summary>
        /// Works at quote level, taking only quoteID, and resends the same request after
        /// reinitialization when the token was rejected.
        /// </summary>
        public override void UpdateLineItemMasterIntegrationHashCodeToNullForQuote(Guid quoteID)
        {
            SetContext();
            this.UpdateLineItemMasterIntegrationHashCodeToNullForQuoteP(quoteID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                this.UpdateLineItemMasterIntegrationHashCodeToNullForQuoteP(quoteID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
        }

		/// <summary>
		/// Quote-level form of UpdateLineItemMasterSentToBackendSystem, keyed by quoteID instead of
		/// a line item master ID.
		/// </summary>
		public override void UpdateLineItemMasterSentToBackendSystemForQuote(Guid quoteID, bool sentToBackendSystem)
		{
			SetContext();
			this.UpdateLineItemMasterSentToBackendSystemForQuoteP(quoteID, sentToBackendSystem);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				this.UpdateLineItemMasterSentToBackendSystemForQuoteP(quoteID, sentToBackendSystem);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
		}

		/// <summary>
		/// Passes a null LCID, so the two-argument overload runs with no locale given.
		/// </summary>
		public override ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID)
		{
			return GetNewestVersion(ConfiguratorID, null);
		}

		/// <summary>
		/// LCID is nullable and goes to GetNewestVersionP unchanged on both attempts; cs holds the
		/// struct from the last one.
		/// </summary>
		public override ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID, int? LCID)
		{						
            SetContext();
			ConfiguratorStruct cs = this.GetNewestVersionP(ConfiguratorID, LCID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				cs = this.GetNewestVersionP(ConfiguratorID, LCID); 
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return cs;			
		}

		/// <summary>
		/// Both IDs go to LinesNeedEngineeringP, and the bool from the last attempt is returned.
		/// </summary>
		public override bool LinesNeedEngineering(Guid QuoteID, Guid LineItemMasterID)
		{
			SetContext();
			bool result=this.LinesNeedEngineeringP(QuoteID, LineItemMasterID);
			if (this.InvalidToken())
			{
				this.InitializeRemoteComponent(true);
				result=this.LinesNeedEngineeringP(QuoteID, LineItemMasterID);
				if (this.InvalidToken())
					throw CommonFunctions.CreateInvalidTokenMessageException();
			}
			return result;
		}
		#endregion

        #region Quote Locking
        /// <summary>
        /// newLock is an out value that the retry reassigns, so together with the bool result it
        /// always describes the second attempt when one ran.
        /// </summary>
        public override bool LockQuoteOrContinueLock(Guid quoteID, Guid userID, out bool newLock)
        {
            SetContext();
            bool result = this.m_oDataAccess.LockQuoteOrContinueLock(quoteID, userID, out newLock);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                result = this.m_oDataAccess.LockQuoteOrContinueLock(quoteID, userID, out newLock);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return result;
        }

        /// <summary>
        /// Calls m_oDataAccess directly, like the other lock-taking calls, and returns its bool
        /// from the last attempt.
        /// </summary>
        public override bool LockQuoteExclusive(Guid quoteID, Guid userID)
        {
            SetContext();
            bool result = this.m_oDataAccess.LockQuoteExclusive(quoteID, userID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                result = this.m_oDataAccess.LockQuoteExclusive(quoteID, userID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return result;
        }

        /// <summary>
        /// The unlock is sent again after reinitialization when the token was rejected, with the
        /// same quoteID and userID.
        /// </summary>
        public override void UnlockQuote(Guid quoteID, Guid userID)
        {
            SetContext();
            this.m_oDataAccess.UnlockQuote(quoteID, userID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                this.m_oDataAccess.UnlockQuote(quoteID, userID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
        }

        /// <summary>
        /// Takes no userID; evenRemoveServerLocks is passed through to m_oDataAccess on both
        /// attempts.
        /// </summary>
        public override void ForceUnlockQuote(Guid quoteID, bool evenRemoveServerLocks)
        {
            SetContext();
            this.m_oDataAccess.ForceUnlockQuote(quoteID, evenRemoveServerLocks);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                this.m_oDataAccess.ForceUnlockQuote(quoteID, evenRemoveServerLocks);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
        }

        /// <summary>
        /// Lock state comes through QuoteLockedP as a LockReason rather than as a bool.
        /// </summary>
        public override LockReason QuoteLocked(Guid QuoteID)
        {
            SetContext();
            LockReason retValue = this.QuoteLockedP(QuoteID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.QuoteLockedP(QuoteID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Returns the name string from GetLockUserNameP, taken from the last attempt.
        /// </summary>
        public override string GetLockUserName(Guid QuoteID)
        {
            SetContext();
            string retValue = this.GetLockUserNameP(QuoteID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetLockUserNameP(QuoteID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }

        /// <summary>
        /// Returns the DateTime from GetLockTimeP for the quote; as with the other lookups, the
        /// value from a rejected attempt is thrown away.
        /// </summary>
        public override DateTime GetLockTime(Guid QuoteID)
        {
            SetContext();
            DateTime retValue = this.GetLockTimeP(QuoteID);
            if (this.InvalidToken())
            {
                this.InitializeRemoteComponent(true);
                retValue = this.GetLockTimeP(QuoteID);
                if (this.InvalidToken())
                    throw CommonFunctions.CreateInvalidTokenMessageException();
            }
            return retValue;
        }
        #endregion

    }
}
