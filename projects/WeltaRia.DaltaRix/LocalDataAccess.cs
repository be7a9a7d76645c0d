/*
 * Adapts a clsDataAccess store to the IMessagesDataAccess interface. Message and quote-status
 * calls are forwarded to it one for one, each inside a lock on a private object, so calls through
 * this instance run one at a time. The larger work is applying quote changes sent as XML.
 * UpdateQuoteFields loads the stored quote header, and UpdateQuoteXML then walks its child
 * elements by lower-cased name and parses each into a quote property; it hands lineitemmasters to
 * UpdateLineItemMasters, which in turn hands lineitems to UpdateLineItems. UpdateLeadTime makes a
 * narrower pass over a fully loaded quote, and both paths save with EditQuote and mark the quote
 * with the ZALDETIASync dirty bit when the quote cache is enabled.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using System.Globalization;
namespace WeltaRia.DaltaRix
{
    /// <summary>
    /// Holds no data beyond the wrapped store, and every public method except Dispose takes the
    /// same lock before it touches oLDA.
    /// </summary>
    public class LocalDataAccess : ZALDETIA.IDataAccess.IMessagesDataAccess
    {
        /// <summary>
        /// Store that does the actual reads and writes. It is supplied by the constructor and stays
        /// shared with whoever created it, so the lock here does not order calls made on it from
        /// elsewhere.
        /// </summary>
        private ZALDETIA.LocalDataAccess.clsDataAccess oLDA;
        /// <summary>
        /// There is one lock per instance, so two wrappers over the same store hold different locks
        /// and do not exclude each other.
        /// </summary>
        private object m_oLockObject = new object();
        
        /// <summary>
        /// Keeps the given store as it is. The store must not be null, because every method
        /// dereferences it.
        /// </summary>
        public LocalDataAccess(ZALDETIA.LocalDataAccess.clsDataAccess localDA)
        {
            oLDA = localDA;
        }

        /// <summary>
        /// Releases nothing; the store belongs to the caller and is left open.
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// Forwards the list to the store under the lock and returns the store's result.
        /// </summary>
        public Boolean SaveMessages(System.Collections.Generic.List<Message> alMessages)
        {
            lock (m_oLockObject)
            {
                return oLDA.SaveMessages(alMessages);
            }
        }

        /// <summary>
        /// Forwards the reason code under the lock; the store decides which messages match it.
        /// </summary>
        public void DeleteLocalMessagesWithReasonCode(int iCodeForMessagesToDelete)
        {
            lock (m_oLockObject)
            {
                oLDA.DeleteLocalMessagesWithReasonCode(iCodeForMessagesToDelete);
            }
        }

        /// <summary>
        /// Reads the count under the lock, so it cannot interleave with a save or delete made
        /// through this instance.
        /// </summary>
        public int GetUnreadMessageCount()
        {
            lock (m_oLockObject)
            {
                return oLDA.GetUnreadMessageCount();
            }
        }
        /// <summary>
        /// Forwards under the lock and returns whatever status the store holds for the quote.
        /// </summary>
        public QuoteStatus GetQuoteStatus(Guid QuoteID)
        {
            lock(m_oLockObject)
            {
                return oLDA.GetQuoteStatus(QuoteID);
            }
        }
        /// <summary>
        /// Public entry for XML quote updates. The lock is held for the whole load, parse and save,
        /// so no other call through this instance runs in between. A parse error in any field
        /// raises out of here after earlier fields were set on the in-memory copy, but before
        /// EditQuote is reached.
        /// </summary>
        public Boolean UpdateQuoteFields(System.Xml.XmlNode quoteNode, Guid QuoteID, IFormatProvider format)
        {
            lock (m_oLockObject)
            {
                return UpdateQuoteXML(quoteNode, QuoteID, format);
            }
        }

        /// <summary>
        /// Applies one lineitems element to line items already held by oLIM. Each child is a line
        /// item element, and line items whose ID oLIM does not return are skipped. For known items,
        /// each grandchild is matched by lower-cased name, and unknown names are ignored.
        /// </summary>
        private void UpdateLineItems(clsLineItemMaster oLIM, XmlNode LineItemsNode, IFormatProvider format)
        {
            DateTime testdate;

            foreach (System.Xml.XmlNode LineItemNode in LineItemsNode.ChildNodes)
            {
                // The ID is read positionally, so it must be the first attribute whatever its
                // name, and the node must be an element. Text that is not a GUID throws
                // FormatException.
                Guid LineItemID = new Guid(LineItemNode.Attributes[0].Value);
                clsLineItem oLineItem = oLIM.GetLineItem(LineItemID);

                if (oLineItem != null)
                {
                    foreach (System.Xml.XmlNode LineItemField in LineItemNode.ChildNodes)
                    {
                        String Name = LineItemField.Name;
                        String Value = LineItemField.InnerText;

                        switch (Name.ToLower())
                        {
                            case "productionstatus":
                                // The integer is cast to ProductionStatus without being checked
                                // against the enum's members, so any integer is stored and only
                                // non-numeric text throws. int.Parse here uses the current
                                // culture, not format.
                                oLineItem.productionStatus = (TormeVex.Quotation.ProductionStatus)int.Parse(Value);
                                break;
                            case "field1":
                                // field1 and field2 map to ExtraFields indexes 0 and 1.
                                oLineItem.ExtraFields[0] = Value;
                                break;
                            case "field2":
                                oLineItem.ExtraFields[1] = Value;
                                break;
                            case "bookdate":
                                testdate = DateTime.MinValue;
                                // Tries the exact pattern first, which has a date and minutes but
                                // no seconds, unlike the quote-level bookdate. Other text goes to
                                // the general parser with the same provider, and if that fails too
                                // the exception leaves the method.
                                try
                                {
                                    testdate = DateTime.ParseExact(Value, "yyyy-MM-dd HH:mm", format);
                                }
                                catch
                                {
                                    testdate = DateTime.Parse(Value, format);
                                }

                                // The parsed date is kept only when the line has a POLineItem;
                                // otherwise it is dropped.
                                if (oLineItem.POLineItem != null)
                                {
                                    oLineItem.POLineItem.BookDate = testdate;
                                }

                                break;
                            default:
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Applies one lineitemmasters element to the quote, with each child's first attribute
        /// holding the master GUID. A master the quote does not return is loaded from the store by
        /// master ID and quote ID and then added to the quote. If the store cannot load it, that
        /// whole element is skipped.
        /// </summary>
        private void UpdateLineItemMasters(clsQuotation oQuote, XmlNode LineItemMasterNodes, IFormatProvider format)
        {
            foreach (System.Xml.XmlNode LineItemMasterNode in LineItemMasterNodes.ChildNodes)
            {
                Guid LineItemMasterID = new Guid(LineItemMasterNode.Attributes[0].Value);
                clsLineItemMaster oLineItemMaster = oQuote.GetLineItemMaster(LineItemMasterID);

                if (oLineItemMaster == null)
                {
                    oLineItemMaster = new clsLineItemMaster();
                    oLineItemMaster.LineItemMasterID = LineItemMasterID;
                    if (!oLDA.LoadLineItemMaster(ref oLineItemMaster, oQuote.QuotationID))
                    {
                        oLineItemMaster = null;
                    }
                    else
                    {
                        oQuote.AddLineItemMaster(oLineItemMaster);
                    }
                }

                // Only masters that were found or loaded receive the field updates below.
                if (oLineItemMaster != null)
                {
                    foreach (System.Xml.XmlNode LineItemMasterField in LineItemMasterNode.ChildNodes)
                    {
                        String Name = LineItemMasterField.Name;
                        String Value = LineItemMasterField.InnerText;
                        switch (Name.ToLower())
                        {
                            case "lineitems":
                                // Nested line items are handed this master, so their IDs are
                                // looked up among this master's lines only.
                                UpdateLineItems(oLineItemMaster, LineItemMasterField, format);
                                break;
                            case "unitconfiguration":
                                oLineItemMaster.UnitConfiguration = Value;
                                break;
                            case "quantity":
                                // Quantity uses the caller's format provider, so under a
                                // comma-decimal culture the text 2,5 becomes 2.5. The integer
                                // fields below use int.Parse without it.
                                oLineItemMaster.Quantity = float.Parse(Value, format);
                                break;
                            case "mastername":
                                oLineItemMaster.LineItemMasterName = Value;
                                break;
                            case "leadtime":
                                oLineItemMaster.LeadTime = int.Parse(Value);
                                break;
                            case "configuratorid":
                                // Both configurator values must be GUID text, or the call throws.
                                oLineItemMaster.ConfiguratorID = new Guid(Value);
                                break;
                            case "configuratorversion":
                                oLineItemMaster.ConfiguratorVersion = new Guid(Value);
                                break;
                            case "description":
                                oLineItemMaster.Description = Value;
                                break;
                            case "room":
                                oLineItemMaster.Room = Value;
                                break;
                            case "linenumber":
                                oLineItemMaster.Number = int.Parse(Value);
                                break;
                            case "purchasingleadtime":
                                oLineItemMaster.PurchasingLeadTime = int.Parse(Value);
                                break;
                            case "hashcode":
                                oLineItemMaster.HashCode = Value;
                                break;
                            case "quantitycanhavedecimal":
                                // Boolean.Parse accepts only true or false in any letter case,
                                // with surrounding white space allowed, so 1 or 0 throws.
                                oLineItemMaster.QuantityCanHaveDecimal = Boolean.Parse(Value);
                                break;
                            case "hashcodenolineitemnumbers":
                                oLineItemMaster.HashCodeNoLineNumbers = Value;
                                break;
                            case "hashcodelineitemnumbers":
                                oLineItemMaster.HashCodeLineItemNumbers = Value;
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads the quote header by ID, applies each child element of quoteNode by lower-cased
        /// name, then saves. Unrecognised names are ignored, and any field absent from the XML
        /// keeps its stored value. If the load fails, nothing is parsed or saved.
        /// </summary>
        private Boolean UpdateQuoteXML(System.Xml.XmlNode quoteNode, Guid QuoteID, IFormatProvider format)
        {
            DateTime testdate;
            // The quote starts empty with only its ID set, and LoadQuoteWithoutLineInformation
            // fills it through the ref argument.
            clsQuotation oQuote = new clsQuotation();
            String Value;

            oQuote.QuotationID = QuoteID;

            if (oLDA.LoadQuoteWithoutLineInformation(ref oQuote))
            {
                foreach (System.Xml.XmlNode QuoteValue in quoteNode)
                {
                    String Name = QuoteValue.Name;
                    Value = QuoteValue.InnerText;

                    switch (Name.ToLower())
                    {
                        // The QuoteID argument picks the quote, so a quoteid element cannot
                        // redirect the update to another one.
                        case "quoteid":
                            break;
                        case "lastserverupdate":
                            // lastserverupdate expects date and time to the second, while the
                            // plain date fields below expect the date alone. Each falls back to
                            // the general parser with the same provider.
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd HH:mm:ss", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.LastServerUpdate = testdate;
                            break;
                        case "firstorderdate":
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.FirstOrderDate = testdate;
                            break;
                        case "additionalfields":
                            oQuote.AdditionalFields = Value;
                            break;
                        case "clientid":
                            oQuote.ClientID = new Guid(Value);
                            break;
                        case "creationdate":
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.CreationDate = testdate;
                            break;
                        case "daterequested":
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.DateRequested = testdate;
                            break;
                        case "errorstatus":
                            // Like the other enum fields, the number is cast with no range check.
                            oQuote.QuoteError = (TormeVex.Quotation.QuoteErrors)int.Parse(Value);
                            break;
                        case "errorstatusmessage":
                            oQuote.QuoteErrorMessage = Value;
                            break;
                        case "flagstatus":
                            oQuote.QuoteFlag = (TormeVex.Quotation.QuoteFlags)int.Parse(Value);
                            break;
                        case "flagmessage":
                            oQuote.QuoteFlagMessage = Value;
                            break;
                        case "expirationdate":
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.ExpirationDate = testdate;
                            break;
                        case "field1":
                            // fieldN goes to ExtraFields index N minus one, so field10 lands at
                            // index 9 and the array must hold at least ten entries.
                            oQuote.ExtraFields[0] = Value;
                            break;
                        case "field2":
                            oQuote.ExtraFields[1] = Value;
                            break;
                        case "field3":
                            oQuote.ExtraFields[2] = Value;
                            break;
                        case "field4":
                            oQuote.ExtraFields[3] = Value;
                            break;
                        case "field5":
                            oQuote.ExtraFields[4] = Value;
                            break;
                        case "field6":
                            oQuote.ExtraFields[5] = Value;
                            break;
                        case "field7":
                            oQuote.ExtraFields[6] = Value;
                            break;
                        case "field8":
                            oQuote.ExtraFields[7] = Value;
                            break;
                        case "field9":
                            oQuote.ExtraFields[8] = Value;
                            break;
                        case "field10":
                            oQuote.ExtraFields[9] = Value;
                            break;
                        case "location":
                            oQuote.Location = (TormeVex.Quotation.QuoteLocations)int.Parse(Value);
                            break;
                        case "orderdate":
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.OrderDate = testdate;
                            break;
                        case "ponumber":
                            oQuote.PONumber = Value;
                            break;
                        case "projectname":
                            oQuote.ProjectName = Value;
                            break;
                        case "quotationname":
                            oQuote.QuotationName = Value;
                            break;
                        case "quotedataversion":
                            oQuote.QuoteDataVersion = int.Parse(Value);
                            break;
                        case "quoteheader":
                            // The header text is wrapped in a new clsQuoteHeader that replaces the
                            // loaded header rather than being merged into it.
                            clsQuoteHeader qh = new clsQuoteHeader();
                            qh.QuoteHeaderXML = Value;
                            oQuote.QuoteHeader = qh;
                            break;
                        case "shipdate":
                            try
                            {
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.ShipDate = testdate;
                            break;
                        case "status":
                            // Only non-numeric text falls back to Nothing, because a numeric value
                            // that matches no member is still cast without error.
                            try
                            {
                                oQuote.Status = (TormeVex.Quotation.QuoteStatus)int.Parse(Value);
                            }
                            catch
                            {
                                oQuote.Status = TormeVex.Quotation.QuoteStatus.Nothing;
                            }
                            break;
                        case "totalfreightcharges":
                            // Both totals are parsed with the caller's format provider.
                            oQuote.TotalFreightCharges = double.Parse(Value, format);
                            break;
                        case "totalsalestax":
                            oQuote.TotalSalesTax = double.Parse(Value, format);
                            break;
                        case "trackingnumber":
                            oQuote.TrackingNumber = Value;
                            break;
                        case "quotenumber":
                            oQuote.UserQuoteNumber = Value;
                            break;
                        case "orderack":
                            oQuote.XMLAcknowledgement = Value;
                            break;
                        case "certification":
                            oQuote.XMLCertificate = Value;
                            break;
                        case "lineitemmasters":
                            // Passes the element itself rather than its text, so nested masters
                            // and line items are read as XML.
                            UpdateLineItemMasters(oQuote,QuoteValue, format);
                            break;
                        case "bookdate":
                            try
                            {
                                // The quote-level bookdate includes seconds, unlike the line-item
                                // bookdate.
                                testdate = DateTime.ParseExact(Value, "yyyy-MM-dd HH:mm:ss", format);
                            }
                            catch
                            {
                                testdate = DateTime.Parse(Value, format);
                            }
                            oQuote.BookDate = testdate;
                            break;
                        case "wasbooked":
                            oQuote.WasBooked = bool.Parse(Value);
                            break;
                        case "wascertified":
                            oQuote.WasCertified = Int32.Parse(Value);
                            break;
                        case "haslinesthathavenotbeenordered":
                            // Because only true is written, this element can set the flag but can
                            // never clear it.
                            Boolean bHasLinesThatHaveNotBeenOrdered = Boolean.Parse(Value);
                            if (bHasLinesThatHaveNotBeenOrdered)    //If this field wasn't set on the server, don't change the existing setting on the client location.
                            {
                                oQuote.HasLinesThatHaveNotBeenOrdered = bHasLinesThatHaveNotBeenOrdered;
                            }
                            break;
                        case "changeordernumber":
                            oQuote.ChangeOrderNumber = Int32.Parse(Value);
                            break;
                        case "revisionnumber":
                            oQuote.RevisionNumber = Int32.Parse(Value);
                            break;
                        case "quoteverificationstatus":
                            oQuote.QuoteVerificationStatus = (QuoteVerificationStatuses)int.Parse(Value);
                            break;
                        case "quoteverificationcompleteduserid":
                            oQuote.QuoteVerificationCompletedUserID = new Guid(Value);
                            break;
                        case "quoteverificationstatusmodifieduserid":
                            oQuote.QuoteVerificationStatusModifiedUserID = new Guid(Value);
                            break;
                        case "earliestlrd":
                            // Parsed with the invariant culture rather than format. If parsing
                            // fails, continue moves on to the next child and the stored value
                            // stays.
                            if (!DateTime.TryParse(Value, CultureInfo.InvariantCulture, DateTimeStyles.None, out testdate))
                                continue;

                            oQuote.EarliestLastRevisionDateFromServer = testdate;
                            break;
                        case "integrationid":
                            oQuote.IntegrationID = Value;
                            break;
                        default:
                            break;
                    }
                }

                // One save covers every field applied from the message.
                oLDA.EditQuote(oQuote, false);

                // The dirty bit is set only when the store's quote cache is enabled.
                if (oLDA != null && oLDA.QuoteCacheOptions.Enabled)
                    oLDA.UpdateQuoteDirtyBit(oQuote.QuotationID, LocalQuoteDirtyBit.ZALDETIASync);
            }

            return true;
        }

        /// <summary>
        /// Forwards under the lock and returns the store's list for that quote.
        /// </summary>
        public System.Collections.Generic.List<TormeVex.Message> GetMessagesForQuote(System.Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                return oLDA.GetMessagesForQuote(QuoteID);
            }
        }

        /// <summary>
        /// Forwards under the lock, so two callers using this instance are not served at the same
        /// moment.
        /// </summary>
        public TormeVex.Message GetNextMessage()
        {
            lock (m_oLockObject)
            {
                return oLDA.GetNextMessage();
            }
        }

        /// <summary>
        /// Sets lead times on existing line items. Unlike UpdateQuoteFields, it loads the whole
        /// quote with LoadQuote. It then walks three levels under LineItemMasters: its children,
        /// their children, and those nodes' child nodes, each of which carries the values as
        /// attributes. Line item IDs that match no line on the quote are ignored.
        /// </summary>
        public Boolean UpdateLeadTime(System.Guid QuoteID, System.Xml.XmlNode LineItemMasters)
        {
            lock (m_oLockObject)
            {
                Guid LineItemID;
                int iLeadTime = 0;
                int iPurchasingLeadTime = 0;
                TormeVex.Quotation.clsQuotation oQuote = new clsQuotation();
                oQuote.QuotationID = QuoteID;

                if (oLDA.LoadQuote(ref oQuote))
                {
                    foreach (System.Xml.XmlNode LineItemMasterNode in LineItemMasters)
                    {
                        foreach (System.Xml.XmlNode LineItemNode in LineItemMasterNode)
                        {
                            foreach (System.Xml.XmlNode LineItem in LineItemNode.ChildNodes)  //<LineItemID,LeadTime,PurchasingLeadTime>
                            {
                                // Attributes are read by position: index 0 is the line item GUID,
                                // 1 the lead time and 2 the purchasing lead time.
                                LineItemID = new Guid(GetAttrValue(LineItem, 0));
                                // Convert.ToInt32 on a string parses with the current culture and
                                // throws on non-numeric text.
                                iLeadTime = Convert.ToInt32(GetAttrValue(LineItem, 1));
                                iPurchasingLeadTime = Convert.ToInt32(GetAttrValue(LineItem, 2));

                                // Each XML line item is found by scanning every master on the
                                // quote. For example, 5 XML lines against 4 masters of 10 lines
                                // each can compare up to 5 × 4 × 10 = 200 pairs.
                                foreach (clsLineItemMaster lineitemmaster in oQuote)
                                {
                                    foreach (TormeVex.Quotation.clsLineItem lineitem in lineitemmaster.LineItems)
                                    {
                                        if (lineitem.LineItemID == LineItemID)
                                        {
                                            lineitem.LeadTime = iLeadTime;
                                            lineitem.PurchasingLeadTime = iPurchasingLeadTime;
                                            // This break leaves only the current master's line
                                            // list, and the scan goes on through the remaining
                                            // masters.
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // One save after all lead times are applied, followed by the dirty bit when
                    // the cache is enabled, as in UpdateQuoteXML.
                    oLDA.EditQuote(oQuote);

                    if (oLDA.QuoteCacheOptions.Enabled)
                        oLDA.UpdateQuoteDirtyBit(oQuote.QuotationID, LocalQuoteDirtyBit.ZALDETIASync);
                }

                return true;
            }
        }   

        /// <summary>
        /// Reads an attribute by position, not by name. The node must be an element with more than
        /// Count attributes; otherwise Item returns null and reading Value throws.
        /// </summary>
        private String GetAttrValue(XmlNode node, int Count)
        {
            return node.Attributes.Item(Count).Value;
        }

        /// <summary>
        /// Forwards under the lock and returns the store's message list.
        /// </summary>
        public TormeVex.MessageList GetDisplayMessages()
        {
            lock (m_oLockObject)
            {
                return oLDA.GetDisplayMessages();
            }
        }

        /// <summary>
        /// Forwards under the lock and returns the store's success flag.
        /// </summary>
        public Boolean DeleteAllMessages()
        {
            lock (m_oLockObject)
            {
                return oLDA.DeleteAllMessages();
            }
        }

        /// <summary>
        /// Forwards the message ID under the lock and returns the store's result.
        /// </summary>
        public Boolean DeleteMessage(Guid MessageID)
        {
            lock (m_oLockObject)
            {
                return oLDA.DeleteMessage(MessageID);
            }
        }

        /// <summary>
        /// Forwards under the lock. UpdateQuoteXML and UpdateLeadTime call the store's method
        /// directly instead, since they already hold the lock.
        /// </summary>
        public void UpdateQuoteDirtyBit(Guid QuoteID, LocalQuoteDirtyBit DirtyBit)
        {
            lock (m_oLockObject)
            {
                oLDA.UpdateQuoteDirtyBit(QuoteID, DirtyBit);
            }
        }

        /// <summary>
        /// Forwards the message under the lock and returns the store's result.
        /// </summary>
        public Boolean UpdateMessage(TormeVex.Message m)
        {
            lock (m_oLockObject)
            {
                return oLDA.UpdateMessage(m);
            }
        }
    }
}
