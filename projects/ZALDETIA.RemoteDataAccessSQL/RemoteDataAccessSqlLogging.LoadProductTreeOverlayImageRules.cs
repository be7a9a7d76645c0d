/*
 * Adds logged pass-through overrides to RemoteDataAccessSQLLogging. Each method builds a LogMethod
 * from the wrapped m_oRemoteDataAccessSQL's MachineID, UserID and ConnectionString plus a fixed
 * name string. It then calls the same-named member on that wrapped object with the arguments
 * unchanged. The using block disposes the LogMethod once the inner call returns or throws, so each
 * scope brackets one delegated call. No method here reads or alters data itself: return values,
 * ref and out values and exceptions all come from the wrapped object, and overloads share one name
 * string.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using ResourceSchedulingClassLibrary;
using System.Globalization;

namespace ZALDETIA.RemoteDataAccessSQL
{
    internal partial class RemoteDataAccessSQLLogging : ARemoteDataAccessSQL
    {
        /// <summary>
        /// The log scope is built before delegating, so it stays open for the whole wrapped call.
        /// The list the wrapped object returns is handed back as is, with no copying or filtering
        /// here.
        /// </summary>
        public override List<ImageOverlayTreeNode> LoadProductTreeOverlayImageRules(int brandID)
        {
            // The three constructor arguments are read from the wrapped object's properties on
            // every call rather than cached, so a change to its MachineID, UserID or
            // ConnectionString shows up in the next scope. If m_oRemoteDataAccessSQL were null,
            // reading these properties would throw before any LogMethod exists.
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadProductTreeOverlayImageRules"))
            {
                // The return value is evaluated first, and Dispose on oLog runs afterwards as the
                // using block exits, so the scope closes only after the wrapped load finishes. An
                // exception from the wrapped call still disposes oLog and then propagates to the
                // caller unchanged.
                return m_oRemoteDataAccessSQL.LoadProductTreeOverlayImageRules(brandID);
            }
        }

        public override ProjectData LoadProject(int projectID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadProject"))
            {
                // projectID is passed through untouched, so any range check or not-found handling
                // happens in the wrapped implementation, not in this layer.
                return m_oRemoteDataAccessSQL.LoadProject(projectID);
            }
        }

        public override ProjectConfigQuestionList LoadProjectQuestionsConfig()
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                  m_oRemoteDataAccessSQL.ConnectionString, "LoadProjectQuestionsConfig"))
            {
                return m_oRemoteDataAccessSQL.LoadProjectQuestionsConfig();
            }
        }

        /// <summary>
        /// All three LoadQuote overloads pass the same "LoadQuote" label, so a log scope alone
        /// cannot show which overload ran.
        /// </summary>
        public override bool LoadQuote(ref clsQuotation oQD)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadQuote"))
            {
                // oQD is forwarded by reference. If the wrapped call assigns a new quotation to
                // it, the caller's variable holds that new instance when this returns, because
                // nothing is copied in between.
                return m_oRemoteDataAccessSQL.LoadQuote(ref oQD);
            }
        }

        public override bool LoadQuote(ref clsQuotation oQD, string QuoteNumber)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadQuote"))
            {
                // QuoteNumber goes to the wrapped call as given. A null or empty number is
                // handled, or rejected, there.
                return m_oRemoteDataAccessSQL.LoadQuote(ref oQD, QuoteNumber);
            }
        }

        public override bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadQuote"))
            {
                // The schema version selects behaviour only inside the wrapped implementation;
                // this override forwards it alongside the by-reference oQD.
                return m_oRemoteDataAccessSQL.LoadQuote(ref oQD, Version);
            }
        }

        /// <summary>
        /// Four inputs shape the wrapped query: the display metadata, a quote count limit, an ID
        /// list and a related-quotes flag.
        /// </summary>
        public override ProjectGridDisplayQuoteInfoList LoadQuoteDisplayInfo(DisplayFieldMetaDataList metaData, int numberOfQuotesLimit, List<Guid> QuoteIDs, bool loadRelatedQuotes)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadQuoteDisplayInfo"))
            {
                // numberOfQuotesLimit, QuoteIDs and loadRelatedQuotes reach the wrapped call
                // unchanged. What a zero limit or an empty or null ID list means is decided there.
                return m_oRemoteDataAccessSQL.LoadQuoteDisplayInfo(metaData, numberOfQuotesLimit, QuoteIDs, loadRelatedQuotes);
            }
        }

        public override HistoryEntryList LoadQuoteHistory(Guid QuoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadQuoteHistory"))
            {
                return m_oRemoteDataAccessSQL.LoadQuoteHistory(QuoteID);
            }
        }

        /// <summary>
        /// Uses its own label rather than "LoadQuote", so log entries keep this variant apart from
        /// the LoadQuote overloads even though it also takes oQD by reference.
        /// </summary>
        public override bool LoadQuoteWithoutLineInformation(ref clsQuotation oQD)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadQuoteWithoutLineInformation"))
            {
                // Any replacement of oQD by the wrapped call is seen directly by the caller
                // through the ref parameter.
                return m_oRemoteDataAccessSQL.LoadQuoteWithoutLineInformation(ref oQD);
            }
        }

        public override List<ResourceGroup> LoadResourceGroups(Guid userID, int licenseID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadResourceGroups"))
            {
                // userID and licenseID are forwarded in the same order the wrapped method declares
                // them.
                return m_oRemoteDataAccessSQL.LoadResourceGroups(userID, licenseID);
            }
        }

        public override List<ClientShippingCalendarAssociation> LoadShippingCalendarAssociationByClientShipAddress(Guid ClientShipAddressID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadShippingCalendarAssociationByClientShipAddress"))
            {
                // The address ID is passed through, and the returned association list is not
                // inspected here.
                return m_oRemoteDataAccessSQL.LoadShippingCalendarAssociationByClientShipAddress(ClientShipAddressID);
            }
        }

        public override ShippingCalendar LoadShippingCalendarRowsByShippingCalendarID(Guid CalendarID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadShippingCalendarRowsByShippingCalendarID"))
            {
                // The calendar the wrapped object builds from CalendarID is returned unchanged.
                return m_oRemoteDataAccessSQL.LoadShippingCalendarRowsByShippingCalendarID(CalendarID);
            }
        }

        public override string LoadSupportData(string appPath, Guid tableID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadSupportData"))
            {
                // appPath and tableID pass straight through; the string result comes back from the
                // wrapped call untouched.
                return m_oRemoteDataAccessSQL.LoadSupportData(appPath, tableID);
            }
        }

        /// <summary>
        /// The parameter named CultureInfo shares its name with the System.Globalization type that
        /// the import at the top supplies. Here it is only forwarded.
        /// </summary>
        public override DataSet LoadTranslationData(string Table, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadTranslationData"))
            {
                // Table, the two column lists and the culture are handed over by reference, and
                // the DataSet comes back unchanged.
                return m_oRemoteDataAccessSQL.LoadTranslationData(Table, KeyColumns, TranslationColumns, CultureInfo);
            }
        }

        public override byte[] LoadUnitConfigHash(string hashCode, int checkDigit)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadUnitConfigHash"))
            {
                // The byte array from the wrapped call is returned as the same reference, not a
                // copy.
                return m_oRemoteDataAccessSQL.LoadUnitConfigHash(hashCode, checkDigit);
            }
        }

        /// <summary>
        /// Returns nothing, so any effect reaches the caller only through wgl, which the caller and
        /// the wrapped call both reference, or through the wrapped object's own state.
        /// </summary>
        public override void LoadWorkflowGroup(WorkflowGrpList wgl)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadWorkflowGroup"))
            {
                m_oRemoteDataAccessSQL.LoadWorkflowGroup(wgl);
            }
        }

        public override void LoadWorkflowInfo(ref WorkflowInfoList wfi, string StatusIDs)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadWorkflowInfo"))
            {
                // wfi is passed by reference, so a list the wrapped call assigns replaces the
                // caller's reference directly. StatusIDs is forwarded as the raw string.
                m_oRemoteDataAccessSQL.LoadWorkflowInfo(ref wfi, StatusIDs);
            }
        }

        public override void LoadWorkflowStatus(WorkflowStatusList wsl, int type)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LoadWorkflowStatus"))
            {
                // wsl and the integer type code reach the wrapped call unchanged; this override
                // does not check the type value.
                m_oRemoteDataAccessSQL.LoadWorkflowStatus(wsl, type);
            }
        }

        public override bool LockQuoteExclusive(Guid quoteID, Guid userID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LockQuoteExclusive"))
            {
                // The lock result comes straight from the wrapped call. This layer neither retries
                // nor reports anything about a failed lock.
                return m_oRemoteDataAccessSQL.LockQuoteExclusive(quoteID, userID);
            }
        }

        /// <summary>
        /// newLock is an out parameter, and C# requires it to be assigned before a normal return.
        /// </summary>
        public override bool LockQuoteOrContinueLock(Guid quoteID, Guid userID, out bool newLock)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LockQuoteOrContinueLock"))
            {
                // Passing newLock straight to the wrapped call's out parameter satisfies that
                // rule, so it holds whatever the wrapped call set. If the call throws, the caller
                // gets no value.
                return m_oRemoteDataAccessSQL.LockQuoteOrContinueLock(quoteID, userID, out newLock);
            }
        }

        public override bool LockRestoreQuote(string QuoteNumber, int serverProcessingLockID, out int LockKey)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "LockRestoreQuote"))
            {
                // LockKey follows the same out-parameter path as newLock above: the wrapped call's
                // assignment is what the caller receives.
                return m_oRemoteDataAccessSQL.LockRestoreQuote(QuoteNumber, serverProcessingLockID, out LockKey);
            }
        }

        public override void MarkLineItemMasterUpdatePKResultAsViewed(Guid LineItemMasterID, bool Viewed)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "MarkLineItemMasterUpdatePKResultAsViewed"))
            {
                // The Viewed flag is forwarded as given, so this same call can set it either way.
                m_oRemoteDataAccessSQL.MarkLineItemMasterUpdatePKResultAsViewed(LineItemMasterID, Viewed);
            }
        }

        public override void MarkPKBrandVersionsForPurging()
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                  m_oRemoteDataAccessSQL.ConnectionString, "MarkPKBrandVersionsForPurging"))
            {
                // No arguments are involved, so the log scope is the only thing this override adds
                // around the wrapped call.
                m_oRemoteDataAccessSQL.MarkPKBrandVersionsForPurging();
            }
        }

        public override int MessageOfTheDayCount(Guid userID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "MessageOfTheDayCount"))
            {
                // The count from the wrapped call is returned unchanged; a zero result is not
                // treated specially here.
                return m_oRemoteDataAccessSQL.MessageOfTheDayCount(userID);
            }
        }

        public override void MovePKTest(int PKTestID, int GroupID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "MovePKTest"))
            {
                // Both IDs are forwarded in declared order; nothing here checks that either one
                // exists.
                m_oRemoteDataAccessSQL.MovePKTest(PKTestID, GroupID);
            }
        }

        public override ClientsStructSearchResultList PerformContactSearch(SqlSearchList searchList)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PerformContactSearch"))
            {
                // Both PerformContactSearch overloads log under one label, so the paged and
                // unpaged searches look alike in the scope name.
                return m_oRemoteDataAccessSQL.PerformContactSearch(searchList);
            }
        }

        /// <summary>
        /// maxPage is passed by ref, so the caller must definitely assign it before calling, and
        /// the wrapped search may overwrite it.
        /// </summary>
        public override ClientsStructSearchResultList PerformContactSearch(SqlSearchList searchList, int currentPage, int contactsPerPage, string orderBy, bool ascending, ref int maxPage)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PerformContactSearch"))
            {
                // The paging and sort arguments go through unchanged. The value the wrapped call
                // leaves in maxPage is what the caller sees.
                return m_oRemoteDataAccessSQL.PerformContactSearch(searchList, currentPage, contactsPerPage, orderBy, ascending, ref maxPage);
            }
        }

        public override bool PKBrandHasDLLListFile(Guid ConfiguratorID, int PKVersion, int BrandID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PKBrandHasDLLListFile"))
            {
                // The three identifiers are forwarded in declared order to the wrapped check.
                return m_oRemoteDataAccessSQL.PKBrandHasDLLListFile(ConfiguratorID, PKVersion, BrandID);
            }
        }

        public override bool PKGroupExists(int PKTestGroupID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PKGroupExists"))
            {
                // Both PKGroupExists overloads share the "PKGroupExists" label, one looking up by
                // ID and one by name and client.
                return m_oRemoteDataAccessSQL.PKGroupExists(PKTestGroupID);
            }
        }

        public override bool PKGroupExists(string Name, Guid clientID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PKGroupExists"))
            {
                // Name and clientID pass through untouched; any case or trimming rules for Name
                // apply only inside the wrapped check.
                return m_oRemoteDataAccessSQL.PKGroupExists(Name, clientID);
            }
        }

        public override bool PKTestExists(int PKTestID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PKTestExists"))
            {
                // The PKTestExists overloads also share a label, so the ID lookup and the name
                // lookup cannot be told apart by scope name.
                return m_oRemoteDataAccessSQL.PKTestExists(PKTestID);
            }
        }

        public override bool PKTestExists(string Name, Guid clientID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                  m_oRemoteDataAccessSQL.ConnectionString, "PKTestExists"))
            {
                // Name and clientID are passed to the wrapped check exactly as received.
                return m_oRemoteDataAccessSQL.PKTestExists(Name, clientID);
            }
        }

        public override bool PKTestTemplateNameUnique(string name, int id, PKAutomationTemplateTypeEnum type)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                  m_oRemoteDataAccessSQL.ConnectionString, "PKTestTemplateNameUnique"))
            {
                // name, id and the template type enum are forwarded, and the wrapped call's
                // boolean is returned as is.
                return m_oRemoteDataAccessSQL.PKTestTemplateNameUnique(name, id, type);
            }
        }

        public override void PostCancelQuoteMessage(Guid QuoteID, string QuoteNumber, DateTime LastServerUpdate)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostCancelQuoteMessage"))
            {
                // The cancel message carries the caller's LastServerUpdate value unchanged;
                // nothing here compares it with anything.
                m_oRemoteDataAccessSQL.PostCancelQuoteMessage(QuoteID, QuoteNumber, LastServerUpdate);
            }
        }

        public override void PostDeleteQuoteMessage(Guid QuoteID, string QuoteNumber)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostDeleteQuoteMessage"))
            {
                // Both identifiers go through to the wrapped call, and nothing is returned.
                m_oRemoteDataAccessSQL.PostDeleteQuoteMessage(QuoteID, QuoteNumber);
            }
        }

        public override void PostDownloadQuoteMessage(clsQuotation oQuote)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostDownloadQuoteMessage"))
            {
                // The three PostDownloadQuoteMessage overloads share one label. This one passes
                // the whole quotation object by value reference, not by ref.
                m_oRemoteDataAccessSQL.PostDownloadQuoteMessage(oQuote);
            }
        }

        public override void PostDownloadQuoteMessage(Guid QuoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostDownloadQuoteMessage"))
            {
                // This overload receives only the quote ID and forwards it as is.
                m_oRemoteDataAccessSQL.PostDownloadQuoteMessage(QuoteID);
            }
        }

        public override void PostDownloadQuoteMessage(Guid QuoteID, string UserQuoteNumber)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostDownloadQuoteMessage"))
            {
                // UserQuoteNumber is forwarded alongside the ID; a null value is left for the
                // wrapped call to handle.
                m_oRemoteDataAccessSQL.PostDownloadQuoteMessage(QuoteID, UserQuoteNumber);
            }
        }

        public override void PostEngineeringFinishedMessage(clsQuotation oQuote)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostEngineeringFinishedMessage"))
            {
                // The quotation reference is passed through; nothing is returned to the caller.
                m_oRemoteDataAccessSQL.PostEngineeringFinishedMessage(oQuote);
            }
        }

        public override void PostMessageForQuote(Guid QuoteID, string Message, string MessageName, bool BackGroundProcessing, bool DisplayMessageToUser, Guid userID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                  m_oRemoteDataAccessSQL.ConnectionString, "PostMessageForQuote"))
            {
                // All six arguments, including both flags and userID, are forwarded in their
                // declared order.
                m_oRemoteDataAccessSQL.PostMessageForQuote(QuoteID, Message, MessageName, BackGroundProcessing, DisplayMessageToUser, userID);
            }
        }

        public override void PostQuotePendingVerificationMessage(Guid QuoteID, string QuoteNumber, DateTime LastServerUpdate, Guid userID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostQuotePendingVerificationMessage"))
            {
                // LastServerUpdate and userID go to the wrapped call exactly as received.
                m_oRemoteDataAccessSQL.PostQuotePendingVerificationMessage(QuoteID, QuoteNumber, LastServerUpdate, userID);
            }
        }

        public override void PostQuoteVerificationCompleteMessage(clsQuotation Quote)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostQuoteVerificationCompleteMessage"))
            {
                // Quote is passed as the same object reference the caller holds.
                m_oRemoteDataAccessSQL.PostQuoteVerificationCompleteMessage(Quote);
            }
        }

        /// <summary>
        /// Unlike most Post overloads here, this one returns a boolean, which comes straight from
        /// the wrapped call.
        /// </summary>
        public override bool PostUpdateQuoteFieldsMessage(Guid quoteID, Guid userIDtoSkip, string quoteNumber, clsNameValueList updateFields, bool backgroundProcessing, bool displayMessageToUser, DateTime lastServerUpdate)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                  m_oRemoteDataAccessSQL.ConnectionString, "PostUpdateQuoteFieldsMessage"))
            {
                // updateFields is forwarded as the caller's name-value list reference together
                // with the flags and timestamp.
                return m_oRemoteDataAccessSQL.PostUpdateQuoteFieldsMessage(quoteID, userIDtoSkip, quoteNumber, updateFields, backgroundProcessing, displayMessageToUser, lastServerUpdate);
            }
        }

        public override void PostUpdateQuoteVerificationFieldsMssage(Guid QuoteID, string QuoteNumber, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID, TormeVex.Quotation.QuoteVerificationStatuses VerificationStatus, DateTime LastServerUpdate)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PostUpdateQuoteVerificationFieldsMssage"))
            {
                // The label string matches the method name as declared, so a search for either one
                // finds the other.
                m_oRemoteDataAccessSQL.PostUpdateQuoteVerificationFieldsMssage(QuoteID, QuoteNumber, VerificationStatusModifiedUserID, VerificationCompletedUserID, VerificationStatus, LastServerUpdate);
            }
        }

        public override bool PromotionsOutOfDate(Guid ClientID, DateTime LastCheckedDate, DateTime CurrentDate)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "PromotionsOutOfDate"))
            {
                // Both dates come from the caller. This layer does not read a clock or compare
                // LastCheckedDate with CurrentDate itself.
                return m_oRemoteDataAccessSQL.PromotionsOutOfDate(ClientID, LastCheckedDate, CurrentDate);
            }
        }

        public override int QuoteChildCountByChildType(Guid oQuoteID, TormeVex.Quotation.ChildQuoteTypes eType)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteChildCountByChildType"))
            {
                // The child type enum is forwarded unchanged, and the wrapped call's count is
                // returned.
                return m_oRemoteDataAccessSQL.QuoteChildCountByChildType(oQuoteID, eType);
            }
        }

        public override bool QuoteExists(Guid quoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteExists"))
            {
                // The two QuoteExists overloads, by ID and by number, both log under
                // "QuoteExists".
                return m_oRemoteDataAccessSQL.QuoteExists(quoteID);
            }
        }

        public override bool QuoteExists(string QuoteNumber)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteExists"))
            {
                // QuoteNumber reaches the wrapped check without normalisation.
                return m_oRemoteDataAccessSQL.QuoteExists(QuoteNumber);
            }
        }

        public override bool QuoteExistsInArchive(Guid quoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteExistsInArchive"))
            {
                // Uses a separate label from QuoteExists, so checks against the archive stay
                // distinguishable in logs.
                return m_oRemoteDataAccessSQL.QuoteExistsInArchive(quoteID);
            }
        }

        public override bool QuoteHasMissingData(Guid QuoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteHasMissingData"))
            {
                // The boolean from the wrapped call is returned without interpretation.
                return m_oRemoteDataAccessSQL.QuoteHasMissingData(QuoteID);
            }
        }

        public override void QuoteHasNoManufacturerLines(Guid gQuoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteHasNoManufacturerLines"))
            {
                // Declared void despite its question-like name, so any result exists only as an
                // effect inside the wrapped call.
                m_oRemoteDataAccessSQL.QuoteHasNoManufacturerLines(gQuoteID);
            }
        }

        public override bool QuoteIntegrationIDExists(string IntegrationID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteIntegrationIDExists"))
            {
                // IntegrationID passes through as given.
                return m_oRemoteDataAccessSQL.QuoteIntegrationIDExists(IntegrationID);
            }
        }

        public override bool QuoteLineNumberExists(Guid quoteID, int lineNumber)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteLineNumberExists"))
            {
                // quoteID and lineNumber are forwarded; what counts as a valid line number is
                // decided by the wrapped call.
                return m_oRemoteDataAccessSQL.QuoteLineNumberExists(quoteID, lineNumber);
            }
        }

        public override LockReason QuoteLocked(Guid QuoteID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteLocked"))
            {
                // The LockReason value from the wrapped call is returned unchanged.
                return m_oRemoteDataAccessSQL.QuoteLocked(QuoteID);
            }
        }

        public override bool QuoteTaskHasAppointments(int taskID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "QuoteTaskHasAppointments"))
            {
                // taskID is forwarded, and the wrapped answer is returned.
                return m_oRemoteDataAccessSQL.QuoteTaskHasAppointments(taskID);
            }
        }

        public override bool ReleaseDelayedReleaseScreenLinesForQuotes(List<Guid> QuoteIDs, bool MarkAsReadyForRelease, DateTime ShipDate, Guid userID, string ShippingInstructions)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "ReleaseDelayedReleaseScreenLinesForQuotes"))
            {
                // The ID list reference, flag, date, user and instructions all reach the wrapped
                // call in declared order.
                return m_oRemoteDataAccessSQL.ReleaseDelayedReleaseScreenLinesForQuotes(QuoteIDs, MarkAsReadyForRelease, ShipDate, userID, ShippingInstructions);
            }
        }

        public override bool RemoveLock(Lock oLock)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "RemoveLock"))
            {
                // oLock is passed as the caller's reference, and the success flag from the wrapped
                // call is returned.
                return m_oRemoteDataAccessSQL.RemoveLock(oLock);
            }
        }

        public override void RemoveQuoteVerificationHold(Guid QuoteID, Guid userID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "RemoveQuoteVerificationHold"))
            {
                // Both IDs are forwarded; nothing is returned.
                m_oRemoteDataAccessSQL.RemoveQuoteVerificationHold(QuoteID, userID);
            }
        }

        public override void ResetClientShippingDefault(Guid ClientID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "ResetClientShippingDefault"))
            {
                // ClientID passes through to the wrapped reset.
                m_oRemoteDataAccessSQL.ResetClientShippingDefault(ClientID);
            }
        }

        /// <summary>
        /// ThreadID stays nullable all the way through, so a null thread ID reaches the wrapped
        /// call unchanged.
        /// </summary>
        public override bool RestoreQuoteFromArchive(string QuoteNumber, int? ThreadID, List<string> DatabasesWithStoredProcedureAlreadyGenerated)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                m_oRemoteDataAccessSQL.ConnectionString, "RestoreQuoteFromArchive"))
            {
                // The database list is the caller's own reference. Any entries the wrapped call
                // adds are visible to the caller afterwards.
                return m_oRemoteDataAccessSQL.RestoreQuoteFromArchive(QuoteNumber, ThreadID, DatabasesWithStoredProcedureAlreadyGenerated);
            }
        }

        public override List<string> RetreiveSupportFileList(Guid userID)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "RetreiveSupportFileList"))
            {
                // The list from the wrapped call is returned as the same reference.
                return m_oRemoteDataAccessSQL.RetreiveSupportFileList(userID);
            }
        }

        public override void SaveAllLimitedActionInformation(LimitedActionsList lal)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "SaveAllLimitedActionInformation"))
            {
                // lal is forwarded as the caller's reference; nothing is returned.
                m_oRemoteDataAccessSQL.SaveAllLimitedActionInformation(lal);
            }
        }

        public override string SaveAppointment(AppointmentObject oAppointment, int UserContext)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "SaveAppointment"))
            {
                // The string returned by the wrapped save comes back untouched, and UserContext is
                // forwarded as an int.
                return m_oRemoteDataAccessSQL.SaveAppointment(oAppointment, UserContext);
            }
        }

        public override void SaveAppointmentCancellationReasons(DataTable reasons)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "SaveAppointmentCancellationReasons"))
            {
                // The DataTable is passed by reference, so the wrapped call works on the caller's
                // own table.
                m_oRemoteDataAccessSQL.SaveAppointmentCancellationReasons(reasons);
            }
        }

        public override void SaveAttributeSignOffDisclaimer(string signOffDisclaimer)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "SaveAttributeSignOffDisclaimer"))
            {
                // The disclaimer text is forwarded without trimming or a null check.
                m_oRemoteDataAccessSQL.SaveAttributeSignOffDisclaimer(signOffDisclaimer);
            }
        }

        public override void SaveAutoProcessFlag(int ProcessFlag)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "SaveAutoProcessFlag"))
            {
                // ProcessFlag goes through as a raw int, with no range check in this layer.
                m_oRemoteDataAccessSQL.SaveAutoProcessFlag(ProcessFlag);
            }
        }

        public override void SaveBrandsToClientsAndClientGroupings(int brandID, int hierarchyID, List<Guid> clientIDs, List<Guid> clientGroupingIDs)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                               m_oRemoteDataAccessSQL.ConnectionString, "SaveBrandsToClientsAndClientGroupings"))
            {
                // Both ID lists are forwarded as the caller's references, along with brandID and
                // hierarchyID.
                m_oRemoteDataAccessSQL.SaveBrandsToClientsAndClientGroupings(brandID, hierarchyID, clientIDs, clientGroupingIDs);
            }
        }

        public override int SaveBrandVersionFilterRule(VersionFilterRule oRule, VersionFilterRuleForAdmin oAdminRule, int BrandID, string UserName)
        {
            using (LogMethod oLog = new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID,
                                                m_oRemoteDataAccessSQL.ConnectionString, "SaveBrandVersionFilterRule"))
            {
                // The integer result of the wrapped save is returned unchanged, and both rule
                // objects are passed as the caller's references.
                return m_oRemoteDataAccessSQL.SaveBrandVersionFilterRule(oRule, oAdminRule, BrandID, UserName);
            }
        }
    }
}
