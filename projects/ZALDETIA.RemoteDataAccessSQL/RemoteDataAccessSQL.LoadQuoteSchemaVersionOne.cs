/*
 * Loads one quotation from SQL Server into the clsQuotation the caller passes in. It uses
 * oQD.QuotationID to select the Quotes row, left-joined to QuoteNotes and Clients, and copies its
 * columns onto the object. It then fills related collections through further loaders. One
 * connection, opened from sDataBaseLocation, serves every step. The header reader and its command
 * are disposed before the loaders reuse that connection. Most columns are copied only when
 * non-null, so a null column leaves the property as it was, while a few are reset to a default.
 * The method returns true when the query yields at least one row, but the follow-up loaders run
 * either way.
 */
using System;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;
using System.Data;
using System.Data.SqlClient;
using System.Collections;

using TormeVex;
using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.Quotation;
using System.Windows.Forms;


namespace ZALDETIA.RemoteDataAccessSQL
{
	#region Database Selection

	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{	
		#region Quotes

		/// <summary>
		/// Fills oQD in place and reports whether the header query matched a row. oQD.QuotationID
		/// must be set beforehand, since it is the only key every query here uses. Nothing is
		/// caught, so a database error or a failed cast reaches the caller after the finally blocks
		/// have disposed the reader, command and connection.
		/// </summary>
		private bool LoadQuoteSchemaVersionOne(TormeVex.Quotation.clsQuotation oQD)
		{
			// Set to true only inside the row loop, so a QuotationID with no Quotes row leaves it
			// false.
			bool blnReturn = false;
			// Gathers the ten field1..field10 values as strings before they are copied into a
			// string array for ExtraFields.
			ArrayList oExtraFields = new ArrayList();
			string sExtraField;
			// A single PersonalInfoTag is created here and attached to oQD for each row read; only
			// its gUserID is filled in.
			TormeVex.Quotation.PersonalInfoTag oPIT = new TormeVex.Quotation.PersonalInfoTag();


			// This connection is opened once, handed to every loader after the header read, and
			// disposed by the outermost finally.
			SqlConnection oConn = new SqlConnection();
			try
			{
				// sDataBaseLocation supplies the connection string and CommandTimeOut the
				// per-command timeout; both are members of this class.
				oConn.ConnectionString = sDataBaseLocation;
				oConn.Open();


				//Load the Quotes Table

				SqlCommand oComm = new SqlCommand("Select Quotes.QuoteID, UserID, SkipCreditHold, Rush, Hold, Quotes.ClientID, Note,"
                    + " PONumber, CPRNumber, CustomerDeliveryDate, DealerPONumber, Quotes.IntegrationID, Quotes.IntegrationID2, Quotes.IntegrationIDINT, Quotes.IntegrationIDINT2, JobSiteID, ReadOnly, "
					+ " TrackingNumber, CreationDate, TotalSalesTax, TotalFreightCharges, HasNoManufacturerLines, " 
					+ " DepositRequired, DepositReceived, Preferences, ErrorStatus, " 
					+ " ErrorStatusMessage, FlagStatus, FlagMessage, LastServerUpdate, ExpirationDate, " 
					+ " OrderAcknowledgementDate, SendOrderAcknowledgement, OrderAcknowledgementType, " 
					+ " field1, field2, field3, field4, field5, field6, field7, field8, field9, field10, " 
					+ " Contact, QuoteNumber, ProjectName, QuoteName, QuoteHeader, AdditionalFields, " 
					+ " QuoteLocation, Quotes.Status, LastChangedBy, DateRequested, ShipDate, FirstOrderDate, " 
					+ " QuoteHeaderFieldsChanged, OrderDate, Certification, OrderAck, Quotes.MarkupType, QuoteType, ChildType, " 
					+ " ShippingZoneID, Quotes.DropNumber, LoadDate, CompletionDate, TwoStepCompanyID, ShippingMethodID, " 
					+ " PayTermsCode, SalesRepCode, FOB, TotalDealerSH, TotalDealerH, TotalDealerMisc, TotalDealerTax, " 
					+ " TotalDealerTax2, TotalDealerSHOverRide, TotalDealerHOverRide, TotalDealerMiscOverRide, TotalDealerTaxOverRide, " 
					+ " TotalDealerTax2OverRide, WasCertified, Quotes.ClientTaxCodeID, CustomerPaymentTermsID, WasBooked, NextItemID, Forecast, ContractDate, BookDate, Opportunity, WindowStore, " 
					+ " DiscountPercent, DiscountAmount, PaymentDiscountPercent, PaymentDiscountAmount, TaxRatePercent, TaxRateAmount, StartedAsPO, eventid, "
					+ " POOrderRoutingID, SpecialRoutingCharge, ShipFullOrder, PackedforExport, POStatus, PrefinishSelected, PrefinishDefaulted, PriceAdjustmentPct, "
					+ " CustomerTaxCodeID, PriceProtectionDate, PriceProtection, Quotes.ContactName, HasLinesThatHaveNotBeenOrdered, ParentClientID, NewQuoteQuestionValues, Token " 
					+ " ,RestockPct, CreditRGA, CreditInternal, CreditPriorYear, CreditMemoNumber, CreditComments, CreditCashDiscountPct, InvoiceID, CreditDiffAmt1, CreditDiffAmt2, CreditDiffAmt3 "
					+ " ,SpecialOrderEngineerOnOrder, SpecialOrderAssignedToUserID, EngineeringDate,FirstSentToEngineeringDate, SourceQuoteID  "
					+ " ,IsInvoiced, NextChildNumber, AuthorizationNumber, ShipHash, RevisionNumber, PromotionID, ChangeOrderNumber, QuoteHeaderExpandableField, PriceBookID, QuoteTemplateID, QuoteHeaderExpandableBitField, QuoteHeaderExpandableDateField   "
					+ " ,OrderDateTime,ContactID, SpecialOrderOwnerUserID "
					+ " , SiteMeasurementStatus, SiteMeasurementDate, Clients.IntegrationID As ClientIntegrationID, Clients.IntegrationID2 As ClientIntegrationID2"
					+ " , QuoteVerificationStatus, QuoteVerificationCompletedUserID, QuoteVerificationStatusModifiedUserID, ForceQuoteVerification, Quotes.PreServerProcessingStatus, Quotes.EarliestLRD, Quotes.ConstructionType, Quotes.ConstructionSubType, Quotes.CurrencyID"
					+ " , LastQuoteHeaderChange, TotalSurtax"
					+ " , WorkflowQueueStatus, WorkflowQueueLastChangedDate, Quotes.ServiceType "
					+ " , PKCustomSetupChargeRemoved"
					+ " , AllLinesPastLRD"
					+ " , Custom1Tiny, Custom2Tiny, Custom3Tiny, Custom4Tiny, Custom5Tiny, Custom6Tiny"
					+ " , TemplateInfo"
					+ " , IsAlternateQuote, HasChildQuotes"
					+ " , ClientDisclaimerID"
					+ " , RetentionBillDate"
					+ " , ShippingBranchID"
					+ " , TeamMember"
                    + " , Canceled"
                    + " from Quotes WITH (NOLOCK)"
					+ " left outer join QuoteNotes with (NOLOCK) on QuoteNotes.quoteid = quotes.quoteid "
					+ " LEFT OUTER JOIN Clients with (NOLOCK) on Quotes.clientID = Clients.clientID"
					+ " where quotes.Quoteid = @QuoteID", oConn);

				// The nested try/finally blocks dispose the reader and then the command, in that
				// order, before the connection is reused below.
				try
				{
					oComm.CommandTimeout = CommandTimeOut;
					oComm.CommandType = CommandType.Text;
					// The quote id is bound as a parameter rather than spliced into the SQL text;
					// AddWithValue infers the SQL type from the value's .NET type.
					oComm.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
					// This reader must be closed before any other command runs on oConn, because a
					// SqlConnection allows only one open reader unless multiple active result sets
					// are enabled in the connection string.
					SqlDataReader oDataReader = oComm.ExecuteReader();


					try
					{
						// QuoteHeader is replaced before any row is read, so the caller's previous
						// header object is dropped even when no row matches; QuoteHeaderXML is
						// written into this new object.
						oQD.QuoteHeader = new clsQuoteHeader();

						// Each row writes the same oQD properties, so if the query returns more
						// than one row, the values of the last row read are the ones left on the
						// quote.
						while (oDataReader.Read())
						{
							//Quote's PersonalInfoTag
							oPIT.gUserID = (System.Guid)oDataReader["UserID"];
							// UserID is read without a DBNull check, so a null there makes the
							// Guid cast throw; status and preserverprocessingstatus further down
							// are read the same way.
							oQD.PIT = oPIT;

							//Error Status Messages
							if (oDataReader["ErrorStatus"] != System.DBNull.Value)
							{ oQD.QuoteError = (TormeVex.Quotation.QuoteErrors)((int)oDataReader["ErrorStatus"]); }

							if (oDataReader["ErrorStatusMessage"] != System.DBNull.Value)
							{ oQD.QuoteErrorMessage = (string)oDataReader["ErrorStatusMessage"]; }

                            // Convert.ToBoolean on the boxed value accepts a bit column (bool) or
                            // a numeric one, treating any nonzero number as true.
                            if (oDataReader["IsAlternateQuote"] != System.DBNull.Value)
                            { oQD.IsAlternateQuote = Convert.ToBoolean(oDataReader["IsAlternateQuote"]); }

							// Direct unboxing casts such as (int) need the column's exact CLR
							// type: an int column works, but a smallint or bigint column would
							// throw InvalidCastException.
							if (oDataReader["ClientTaxCodeID"] != System.DBNull.Value)
							{ oQD.ClientTaxCodeID = (int)oDataReader["ClientTaxCodeID"]; }

                           if (oDataReader["TeamMember"] != System.DBNull.Value)
                            { oQD.TeamMember = (string)oDataReader["TeamMember"];}

							// The query selects the column as eventid; the reader finds it under
							// EventID because name lookup falls back to a case-insensitive match.
							if (oDataReader["EventID"] != System.DBNull.Value)
							{ oQD.EventID = (int)oDataReader["EventID"]; }

							if (oDataReader["CustomerPaymentTermsID"] != System.DBNull.Value)
							{ oQD.CustomerPaymentTermsID = (int)oDataReader["CustomerPaymentTermsID"]; }

							if (oDataReader["FlagStatus"] != System.DBNull.Value)
							{ 
								oQD.QuoteFlag = (TormeVex.Quotation.QuoteFlags)((int)oDataReader["FlagStatus"]);
							}
							if (oDataReader["FlagMessage"] != System.DBNull.Value)
							{ oQD.QuoteFlagMessage = (string)oDataReader["FlagMessage"]; }

							// The null test uses 'rush' and the read uses 'Rush'; the
							// case-insensitive lookup sends both to the same column. The value is
							// unboxed as int first, so 0 gives false and any other number, for
							// example 2, gives true.
							if (oDataReader["rush"] != System.DBNull.Value)
							{ oQD.Rush = Convert.ToBoolean((int)oDataReader["Rush"]); }

							// Unlike Rush, Hold is passed to Convert.ToBoolean boxed, so either a
							// bit or an integer column type converts.
							if (oDataReader["Hold"] != System.DBNull.Value)
							{ oQD.Hold = Convert.ToBoolean(oDataReader["Hold"]); }

							if (oDataReader["SkipCreditHold"] != System.DBNull.Value)
							{ oQD.SkipCreditHold = Convert.ToBoolean((int)oDataReader["SkipCreditHold"]); }

							// tinyint columns arrive as byte, which is why these six reads cast
							// directly to byte.
							if (oDataReader["Custom1Tiny"] != System.DBNull.Value)
							{ oQD.Custom1Tiny = (byte)oDataReader["Custom1Tiny"]; }
							if (oDataReader["Custom2Tiny"] != System.DBNull.Value)
							{ oQD.Custom2Tiny = (byte)oDataReader["Custom2Tiny"]; }
							if (oDataReader["Custom3Tiny"] != System.DBNull.Value)
							{ oQD.Custom3Tiny = (byte)oDataReader["Custom3Tiny"]; }
							if (oDataReader["Custom4Tiny"] != System.DBNull.Value)
							{ oQD.Custom4Tiny = (byte)oDataReader["Custom4Tiny"]; }
							if (oDataReader["Custom5Tiny"] != System.DBNull.Value)
							{ oQD.Custom5Tiny = (byte)oDataReader["Custom5Tiny"]; }
							if (oDataReader["Custom6Tiny"] != System.DBNull.Value)
							{ oQD.Custom6Tiny = (byte)oDataReader["Custom6Tiny"]; }

							if (oDataReader["LastServerUpdate"] != System.DBNull.Value)
							{ oQD.LastServerUpdate = (DateTime)oDataReader["LastServerUpdate"]; }

							// MarkupType, QuoteType and ChildType are unboxed straight to the
							// enum, which works only when the column's CLR type matches the enum's
							// underlying type.
							if (oDataReader["MarkupType"] != System.DBNull.Value)
							{ oQD.MarkupType = (TormeVex.Quotation.MarkupTypes)oDataReader["MarkupType"]; }

                            if (oDataReader["ReadOnly"] != System.DBNull.Value)
                            { oQD.ReadOnly = Convert.ToBoolean(oDataReader["ReadOnly"]); }

							if (oDataReader["QuoteType"] != System.DBNull.Value)
							{ oQD.QuoteType = (TormeVex.Quotation.QuoteTypes)oDataReader["QuoteType"]; }

							if (oDataReader["ChildType"] != System.DBNull.Value)
							{ oQD.ChildType = (TormeVex.Quotation.ChildQuoteTypes)oDataReader["ChildType"]; }

							// uniqueidentifier columns box as System.Guid, so these reads cast
							// directly; the TwoStepCompanyID set here later decides whether the
							// markup price type is looked up.
							if (oDataReader["TwoStepCompanyID"] != System.DBNull.Value)
							{ oQD.TwoStepCompanyID = (System.Guid)oDataReader["TwoStepCompanyID"]; }

							if (oDataReader["ShippingMethodID"] != System.DBNull.Value)
							{ oQD.ShippingMethodID = (System.Guid)oDataReader["ShippingMethodID"]; }

							if (oDataReader["PayTermsCode"] != System.DBNull.Value)
							{ oQD.PayTermsCode = (string)oDataReader["PayTermsCode"]; }

							if (oDataReader["SalesRepCode"] != System.DBNull.Value)
							{ oQD.SalesRepCode = (string)oDataReader["SalesRepCode"]; }

							// FOB is unboxed to int and then converted to the enum, so any integer
							// is accepted, including one that has no named member.
							if (oDataReader["FOB"] != System.DBNull.Value)
							{ oQD.FOB = (TormeVex.FOB)((int)oDataReader["FOB"]); }

							if (oDataReader["DepositRequired"] != System.DBNull.Value)
							{ oQD.DepositRequired = Convert.ToBoolean(oDataReader["DepositRequired"]); }

							if (oDataReader["DepositReceived"] != System.DBNull.Value)
							{ oQD.DepositReceived = Convert.ToBoolean(oDataReader["DepositReceived"]); }

							if (oDataReader["Preferences"] != System.DBNull.Value)
							{ oQD.Preferences = (string)oDataReader["Preferences"]; }

							if (oDataReader["OrderAcknowledgementDate"] != System.DBNull.Value)
							{ oQD.OrderAcknowledgementDate = (DateTime)oDataReader["OrderAcknowledgementDate"]; }

							// SendOrderAcknowledgement must be an int column because of the (int)
							// unbox; 0 maps to false and every other value to true.
							if (oDataReader["SendOrderAcknowledgement"] != System.DBNull.Value)
							{ oQD.SendOrderAcknowledgement = Convert.ToBoolean((int)oDataReader["SendOrderAcknowledgement"]); }

							if (oDataReader["OrderAcknowledgementType"] != System.DBNull.Value)
							{ oQD.OrderAcknowledgementType = (TormeVex.Quotation.OrderAcknowledgementTypes)((int)oDataReader["OrderAcknowledgementType"]); }

							// The query selects Quotes.ClientID, and the reader exposes it under
							// the bare name ClientID.
							if (oDataReader["ClientID"] != System.DBNull.Value)
							{ oQD.ClientID = (System.Guid)oDataReader["ClientID"]; }

							if (oDataReader["QuoteNumber"] != System.DBNull.Value)
							{ oQD.UserQuoteNumber = (string)oDataReader["QuoteNumber"]; }

							if (oDataReader["ProjectName"] != System.DBNull.Value)
							{ oQD.ProjectName = (string)oDataReader["ProjectName"]; }

							if (oDataReader["QuoteName"] != System.DBNull.Value)
							{ oQD.QuotationName = (string)oDataReader["QuoteName"]; }

							// Money and decimal columns box as decimal, so the value is unboxed to
							// decimal and then narrowed to double. Digits beyond double precision
							// can be lost.
							if (oDataReader["TotalSalesTax"] != System.DBNull.Value)
							{ oQD.TotalSalesTax = (double)(decimal)oDataReader["TotalSalesTax"]; }

							if (oDataReader["TotalFreightCharges"] != System.DBNull.Value)
							{ oQD.TotalFreightCharges = (double)(decimal)oDataReader["TotalFreightCharges"]; }

							// The header XML goes into the clsQuoteHeader created just before the
							// loop.
							if (oDataReader["QuoteHeader"] != System.DBNull.Value)
							{ oQD.QuoteHeader.QuoteHeaderXML = (string)oDataReader["QuoteHeader"]; }

							if (oDataReader["CreationDate"] != System.DBNull.Value)
							{ oQD.CreationDate = (DateTime)oDataReader["CreationDate"]; }

							if (oDataReader["OrderDate"] != System.DBNull.Value)
							{ oQD.OrderDate = (DateTime)oDataReader["OrderDate"]; }

							if (oDataReader["FirstOrderDate"] != System.DBNull.Value)
							{ oQD.FirstOrderDate = (DateTime)oDataReader["FirstOrderDate"]; }

							if (oDataReader["POStatus"] != System.DBNull.Value)
							{ oQD.POStatusCode = (int)oDataReader["POStatus"]; }

							// QuoteHeaderFieldsChanged must be an int column; 1 gives true and 0
							// gives false.
							if (oDataReader["QuoteHeaderFieldsChanged"] != System.DBNull.Value)
							{ oQD.QuoteHeaderFieldsChanged = Convert.ToBoolean((int)oDataReader["QuoteHeaderFieldsChanged"]); }

							if (oDataReader["DateRequested"] != System.DBNull.Value)
							{
								// This is noon on the earliest day SQL Server's datetime type can
								// store. Only that exact instant is mapped to DateTime.MinValue,
								// so 1753-01-01 at midnight or at 12:00:01 passes through
								// unchanged.
								DateTime dtBadDate = new DateTime(1753, 1, 1, 12, 0, 0, 0);
								oQD.DateRequested = (DateTime)oDataReader["DateRequested"];
								//Because of an issue with the MigrationEngine, not all quotes have the proper
								//DateRequested, so this will fix the issue when loading the quote
								if (oQD.DateRequested == dtBadDate)
								{ oQD.DateRequested = DateTime.MinValue; }
							}

							// Unlike most fields, a null ShipDate resets the property to
							// DateTime.MinValue instead of keeping the prior value.
							if (oDataReader["ShipDate"] != System.DBNull.Value)
							{ 
								oQD.ShipDate = (DateTime)oDataReader["ShipDate"]; 
							}
							else
							{ oQD.ShipDate = DateTime.MinValue; }

							if (oDataReader["ShippingZoneID"] != System.DBNull.Value)
							{ oQD.ShippingZoneID = (System.Guid)oDataReader["ShippingZoneID"]; }

							// DropNumber is selected as Quotes.DropNumber and read here under its
							// bare column name.
							if (oDataReader["DropNumber"] != System.DBNull.Value)
							{ oQD.DropNumber = (string)oDataReader["DropNumber"]; }

							if (oDataReader["LoadDate"] != System.DBNull.Value)
							{ oQD.LoadDate = (DateTime)oDataReader["LoadDate"]; }

							if (oDataReader["CompletionDate"] != System.DBNull.Value)
							{ oQD.CompletionDate = (DateTime)oDataReader["CompletionDate"]; }

							if (oDataReader["Certification"] != System.DBNull.Value)
							{ oQD.XMLCertificate = (string)oDataReader["Certification"]; }

							if (oDataReader["OrderAck"] != System.DBNull.Value)
							{ oQD.XMLAcknowledgement = (string)oDataReader["OrderAck"]; }

							if (oDataReader["AdditionalFields"] != System.DBNull.Value)
							{ oQD.AdditionalFields = (string)oDataReader["AdditionalFields"]; }

							if (oDataReader["Contact"] != System.DBNull.Value)
							{ 
								// A new ClientsStruct is built from the serialized Contact text.
								// When Contact is null, clientinfo keeps whatever it held before.
								oQD.clientinfo = new TormeVex.ClientsStruct();
								oQD.clientinfo.LoadSerialization((string)oDataReader["Contact"]);
							}

							if (oDataReader["WindowStore"] != System.DBNull.Value)
							{ 
								//the try is so it will load legacy non integer values in this field
								oQD.WindowStore = -1;
								// A stored 12 gives 12. Text that Convert.ToInt32 cannot parse,
								// such as a word, leaves the -1 set just above, because the empty
								// catch swallows the exception.
								try{oQD.WindowStore = Convert.ToInt32(oDataReader["WindowStore"]);}catch{}
							}

							if (oDataReader["HasNoManufacturerLines"] != System.DBNull.Value)
							{ oQD.HasNoManufacturerLines = Convert.ToBoolean(oDataReader["HasNoManufacturerLines"]); }

							if (oDataReader["PrefinishSelected"] != System.DBNull.Value)
							{ oQD.PrefinishSelected = Convert.ToBoolean(oDataReader["PrefinishSelected"]); }

							if (oDataReader["PrefinishDefaulted"] != System.DBNull.Value)
							{ oQD.PrefinishDefaulted = Convert.ToBoolean(oDataReader["PrefinishDefaulted"]); }

							if (oDataReader["PONumber"] != System.DBNull.Value)
							{ oQD.PONumber = (string)oDataReader["PONumber"]; }

							if (oDataReader["CPRNumber"] != System.DBNull.Value)
							{ oQD.CPRNumber = (string)oDataReader["CPRNumber"]; }

							if (oDataReader["CustomerDeliveryDate"] != System.DBNull.Value)
							{ oQD.CustomerDeliveryDate = (DateTime)oDataReader["CustomerDeliveryDate"]; }

							if (oDataReader["DealerPONumber"] != System.DBNull.Value)
							{ oQD.DealerPONumber = (string)oDataReader["DealerPONumber"]; }

							// These are the Quotes integration columns; the Clients columns with
							// the same names are selected under the ClientIntegrationID aliases
							// and read further down.
							if (oDataReader["IntegrationID"] != System.DBNull.Value)
							{ oQD.IntegrationID = Convert.ToString(oDataReader["IntegrationID"]); }

							if (oDataReader["IntegrationID2"] != System.DBNull.Value)
							{ oQD.IntegrationID2 = Convert.ToString(oDataReader["IntegrationID2"]); }
                            
							// Convert.ToInt64 widens any integer column type, so int and bigint
							// columns both load.
							if (oDataReader["IntegrationIDINT"] != System.DBNull.Value)
							{ oQD.IntegrationIDINT = Convert.ToInt64(oDataReader["IntegrationIDINT"]); }

							if (oDataReader["IntegrationIDINT2"] != System.DBNull.Value)
							{ oQD.IntegrationIDINT2 = Convert.ToInt64(oDataReader["IntegrationIDINT2"]); }
                            
							if (oDataReader["JobSiteID"] != System.DBNull.Value)
							{ oQD.JobSiteID = (System.Guid)oDataReader["JobSiteID"]; }

							if (oDataReader["TrackingNumber"] != System.DBNull.Value)
							{ oQD.TrackingNumber = (string)oDataReader["TrackingNumber"]; }

							if (oDataReader["ExpirationDate"] != System.DBNull.Value)
							{ oQD.ExpirationDate = Convert.ToDateTime(oDataReader["ExpirationDate"]); }

							// Convert.ToInt32 accepts any numeric column type that fits in an int,
							// unlike the direct (int) unboxing used elsewhere.
							if (oDataReader["RevisionNumber"] != System.DBNull.Value)
							{ oQD.RevisionNumber = Convert.ToInt32(oDataReader["RevisionNumber"]); }

							if (oDataReader["ChangeOrderNumber"] != System.DBNull.Value)
							{ oQD.ChangeOrderNumber = Convert.ToInt32(oDataReader["ChangeOrderNumber"]); }

							if (oDataReader["PromotionID"] != System.DBNull.Value)
							{ oQD.PromotionID = Convert.ToInt32(oDataReader["PromotionID"]); }

							//Dealer Charges
							if (oDataReader["TotalDealerSH"] != System.DBNull.Value)
							{ oQD.TotalDealerSH = Convert.ToDouble(oDataReader["TotalDealerSH"]); }
							if (oDataReader["TotalDealerH"] != System.DBNull.Value)
							{ oQD.TotalDealerH = Convert.ToDouble(oDataReader["TotalDealerH"]); }
							if (oDataReader["TotalDealerMisc"] != System.DBNull.Value)
							{ oQD.TotalDealerMisc = Convert.ToDouble(oDataReader["TotalDealerMisc"]); }
							// The TotalDealerTax column feeds the TotalDealerTax1 property, and
							// TotalDealerTaxOverRide further down feeds TotalDealerTax1OverRide.
							if (oDataReader["TotalDealerTax"] != System.DBNull.Value)
							{ oQD.TotalDealerTax1 = Convert.ToDouble(oDataReader["TotalDealerTax"]); }
							if (oDataReader["TotalDealerTax2"] != System.DBNull.Value)
							{ oQD.TotalDealerTax2 = Convert.ToDouble(oDataReader["TotalDealerTax2"]); }
							if (oDataReader["TotalDealerSHOverRide"] != System.DBNull.Value)
							{ oQD.TotalDealerSHOverRide = Convert.ToBoolean(oDataReader["TotalDealerSHOverRide"]); }
							if (oDataReader["TotalDealerMiscOverRide"] != System.DBNull.Value)
							{ oQD.TotalDealerMiscOverRide = Convert.ToBoolean(oDataReader["TotalDealerMiscOverRide"]); }
							if (oDataReader["TotalDealerTaxOverRide"] != System.DBNull.Value)
							{ oQD.TotalDealerTax1OverRide = Convert.ToBoolean(oDataReader["TotalDealerTaxOverRide"]); }
							if (oDataReader["TotalDealerHOverRide"] != System.DBNull.Value)
							{ oQD.TotalDealerHOverRide = Convert.ToBoolean(oDataReader["TotalDealerHOverRide"]); }
							if (oDataReader["TotalDealerTax2OverRide"] != System.DBNull.Value)
							{ oQD.TotalDealerTax2OverRide = Convert.ToBoolean(oDataReader["TotalDealerTax2OverRide"]); }

							//Extra Fields
							for (int i = 1; i < 11; i++)
							{
								// Column names are built as field1 through field10. A null becomes
								// an empty string, so positions do not shift: a null field3 puts
								// "" at index 2. field1 to field3 are also copied to Lot, Block
								// and Model further down.
								if (oDataReader["field" + i.ToString()] != System.DBNull.Value)
								{
									sExtraField = (string)oDataReader["field" + i.ToString()];
								}
								else
								{
									sExtraField = "";
								}
								oExtraFields.Add(sExtraField);
							}
							// A copy of the list is assigned, so later rows appending to oExtraFields
							// leave oQD.ExtraFields as it is.
							oQD.ExtraFields = (string[])oExtraFields.ToArray(typeof(string));

							//Quote Location, Status and Markup Types
							if (oDataReader["QuoteLocation"] != System.DBNull.Value)
							{ oQD.Location = (TormeVex.Quotation.QuoteLocations)((int)oDataReader["QuoteLocation"]); }

							// status and preserverprocessingstatus resolve to Quotes.Status and
							// Quotes.PreServerProcessingStatus through the case-insensitive
							// lookup, and both are unboxed as int with no null check.
							oQD.Status = (TormeVex.Quotation.QuoteStatus)((int)oDataReader["status"]);

							oQD.PreServerProcessingStatus = (TormeVex.Quotation.QuoteStatus)((int)oDataReader["preserverprocessingstatus"]);

							// A null WasCertified is stored as 0 rather than leaving the prior
							// value.
							if (oDataReader["WasCertified"] != System.DBNull.Value)
							{ oQD.WasCertified = (int)oDataReader["WasCertified"]; }
							else
							{ oQD.WasCertified = 0; }

							if (oDataReader["NextItemID"] != System.DBNull.Value)
							{ oQD.NextItemID = (int)oDataReader["NextItemID"]; }

							if (oDataReader["NextChildNumber"] != System.DBNull.Value)
							{ oQD.NextChildNumber = Convert.ToInt32(oDataReader["NextChildNumber"]); }

							// ToString accepts any column type here, so AuthorizationNumber is
							// stored as text whatever its SQL type.
							if (oDataReader["AuthorizationNumber"] != System.DBNull.Value)
							{ oQD.AuthorizationNumber = oDataReader["AuthorizationNumber"].ToString(); }

							if (oDataReader["QuoteHeaderExpandableField"] != System.DBNull.Value)
							{ oQD.QuoteHeaderExpandableField = (int)oDataReader["QuoteHeaderExpandableField"]; }

							// The date is turned into text and parsed back under the same current
							// culture, so the parse reads the format that ToString produced.
							if (oDataReader["QuoteHeaderExpandableDateField"] != System.DBNull.Value)
							{ oQD.QuoteHeaderExpandableDateField = DateTime.Parse(oDataReader["QuoteHeaderExpandableDateField"].ToString()); }

							if (oDataReader["QuoteHeaderExpandableBitField"] != System.DBNull.Value)
							{ oQD.QuoteHeaderExpandableBitField = Convert.ToBoolean(oDataReader["QuoteHeaderExpandableBitField"]); }

							// PriceBook
							if (oDataReader["PriceBookID"] != System.DBNull.Value)
							{ oQD.PriceBook = (int)oDataReader["PriceBookID"]; }

							// QuoteTemplateID and PriceBookID, read just above, are unboxed as
							// int, so both columns must be int typed.
							if (oDataReader["QuoteTemplateID"] != System.DBNull.Value)
							{ oQD.QuoteTemplateID = (int)oDataReader["QuoteTemplateID"]; }

							if (oDataReader["Note"] != System.DBNull.Value)
							{
								// Note comes from the left-joined QuoteNotes table and is null
								// when no notes row exists. When present, its bytes are passed to
								// Zip.UnZipData and the result becomes Notes.
								oQD.Notes = Zip.UnZipData((byte[])oDataReader["Note"]); 
							}

                            if (oDataReader["ShipHash"] != System.DBNull.Value) { oQD.ShipHash = oDataReader["ShipHash"].ToString(); }
                            if (oDataReader["WasBooked"] != System.DBNull.Value) { oQD.WasBooked = Convert.ToBoolean(oDataReader["WasBooked"]); }
							if (oDataReader["Forecast"] != System.DBNull.Value) { oQD.Forecast = Convert.ToBoolean(oDataReader["Forecast"]); }
							if (oDataReader["ContractDate"] != System.DBNull.Value) { oQD.ContractDate = (DateTime)oDataReader["ContractDate"];}
							if (oDataReader["BookDate"] != System.DBNull.Value) { oQD.BookDate = (DateTime)oDataReader["BookDate"];}
						
                            // These four amounts go through ToString and double.Parse under the
                            // current culture. A decimal 2.5 is written and read back as 2.5 even
                            // where the culture's decimal separator is a comma.
                            if (oDataReader["PaymentDiscountPercent"] != System.DBNull.Value) { oQD.PaymentDiscountPercent = double.Parse(oDataReader["PaymentDiscountPercent"].ToString()); }
							if (oDataReader["PaymentDiscountAmount"] != System.DBNull.Value) 
                            { 
                                oQD.PaymentDiscountAmount = double.Parse(oDataReader["PaymentDiscountAmount"].ToString()); 
                            }

							if (oDataReader["TaxRatePercent"] != System.DBNull.Value) { oQD.TaxRatePercent = double.Parse(oDataReader["TaxRatePercent"].ToString()); }
							if (oDataReader["TaxRateAmount"] != System.DBNull.Value) {oQD.TaxRateAmount = double.Parse(oDataReader["TaxRateAmount"].ToString()); }
							
                            if (oDataReader["StartedAsPO"] != System.DBNull.Value) { oQD.StartedAsPO = Convert.ToBoolean(oDataReader["StartedAsPO"]); }
							
                            if (oDataReader["POOrderRoutingID"] != System.DBNull.Value) { oQD.POOrderRoutingID = (int)oDataReader["POOrderRoutingID"]; }
							
                            if (oDataReader["SpecialRoutingCharge"] != System.DBNull.Value) { oQD.SpecialRoutingCharge =  Convert.ToDouble(oDataReader["SpecialRoutingCharge"]); }
							if (oDataReader["ShipFullOrder"] != System.DBNull.Value) { oQD.ShipFullOrder = Convert.ToBoolean(oDataReader["ShipFullOrder"]); }
							if (oDataReader["PackedforExport"] != System.DBNull.Value) { oQD.PackedForExport = Convert.ToBoolean(oDataReader["PackedforExport"]);}

							if (oDataReader["ClientDisclaimerID"] != System.DBNull.Value) { oQD.ClientDisclaimerID = (int)oDataReader["ClientDisclaimerID"];}

							// The text of PriceAdjustmentPct is parsed to float and stored in
							// PriceAdjustmentFactor without scaling, so a stored 5 stays 5.
							if (oDataReader["PriceAdjustmentPct"] != System.DBNull.Value)
							{ oQD.PriceAdjustmentFactor = float.Parse(oDataReader["PriceAdjustmentPct"].ToString());}

							// CustomerTaxCodeID is parsed from its text form, so any integer
							// column type loads; the earlier ClientTaxCodeID read needs an exact
							// int.
							if (oDataReader["CustomerTaxCodeID"] != System.DBNull.Value)
							{ oQD.CustomerTaxCodeID = int.Parse(oDataReader["CustomerTaxCodeID"].ToString());}

							if (oDataReader["PriceProtectionDate"] != System.DBNull.Value)
							{ oQD.PriceProtectionDate = DateTime.Parse(oDataReader["PriceProtectionDate"].ToString());}

							if (oDataReader["PriceProtection"] != System.DBNull.Value)
							{ oQD.PriceProtection = Convert.ToBoolean(oDataReader["PriceProtection"]); }

							if (oDataReader["ParentClientID"] != System.DBNull.Value)
							{ oQD.ParentClientID = (System.Guid)oDataReader["ParentClientID"]; }

							if (oDataReader["NewQuoteQuestionValues"] != System.DBNull.Value)
							{
								// The raw byte array is assigned with no decoding in this method.
								oQD.NewQuoteQuestionValuesNative = (byte[])oDataReader["NewQuoteQuestionValues"];
							}

							if (oDataReader["Token"] != System.DBNull.Value)
							{
								oQD.Token = (string)oDataReader["Token"];
							}

							//Credit Fields
							if (oDataReader["RestockPct"] != System.DBNull.Value) { oQD.RestockPct = Convert.ToDouble(oDataReader["RestockPct"]); }
							// CreditRGA, CreditMemoNumber, CreditComments and InvoiceID are stored
							// through ToString, so they become text whatever the column type.
							if (oDataReader["CreditRGA"] != System.DBNull.Value) { oQD.CreditRGA = oDataReader["CreditRGA"].ToString(); }
							if (oDataReader["CreditInternal"] != System.DBNull.Value) {oQD.CreditInternal = Convert.ToBoolean(oDataReader["CreditInternal"]); }
							if (oDataReader["CreditPriorYear"] != System.DBNull.Value) {oQD.CreditPriorYear = Convert.ToBoolean(oDataReader["CreditPriorYear"]);}
							if (oDataReader["CreditMemoNumber"] != System.DBNull.Value) {oQD.CreditMemoNumber = oDataReader["CreditMemoNumber"].ToString();}
							if (oDataReader["CreditComments"] != System.DBNull.Value) { oQD.CreditComments = oDataReader["CreditComments"].ToString(); }
							if (oDataReader["CreditCashDiscountPct"] != System.DBNull.Value) { oQD.CreditCashDiscountPct = Convert.ToDouble(oDataReader["CreditCashDiscountPct"]); }
							if (oDataReader["InvoiceID"] != System.DBNull.Value) { oQD.InvoiceID = oDataReader["InvoiceID"].ToString(); }
							// IsInvoiced is converted from its text form.
							// Convert.ToBoolean(string) accepts "True" or "False" in any case,
							// which is how a bit value renders, and throws FormatException for
							// other text such as "1".
							if (oDataReader["IsInvoiced"] != System.DBNull.Value) { oQD.IsInvoiced = Convert.ToBoolean(oDataReader["IsInvoiced"].ToString()); }

							if (oDataReader["CreditDiffAmt1"] != System.DBNull.Value) { oQD.CreditDiffAmt1 = Convert.ToDouble(oDataReader["CreditDiffAmt1"]); }
							if (oDataReader["CreditDiffAmt2"] != System.DBNull.Value) { oQD.CreditDiffAmt2 = Convert.ToDouble(oDataReader["CreditDiffAmt2"]); }
							if (oDataReader["CreditDiffAmt3"] != System.DBNull.Value) { oQD.CreditDiffAmt3 = Convert.ToDouble(oDataReader["CreditDiffAmt3"]); }
                            
							// SpecialOrderEngineerOnOrder
							if (oDataReader["SpecialOrderEngineerOnOrder"] != System.DBNull.Value)
							{ oQD.SpecialOrderEngineerOnOrder = Convert.ToBoolean(oDataReader["SpecialOrderEngineerOnOrder"]); }

							// SpecialOrderAssignedToUserID
							if (oDataReader["SpecialOrderAssignedToUserID"] != System.DBNull.Value)
							{ oQD.SpecialOrderAssignedToUserID = (System.Guid)oDataReader["SpecialOrderAssignedToUserID"]; }

							// EngineeringDate
							if (oDataReader["EngineeringDate"] != System.DBNull.Value) { oQD.EngineeringDate = Convert.ToDateTime(oDataReader["EngineeringDate"]);}

							//SpecialOrderOwnerUserID
							if (oDataReader["SpecialOrderOwnerUserID"] != System.DBNull.Value)
							{ oQD.SpecialOrderOwnerUserID = (System.Guid)oDataReader["SpecialOrderOwnerUserID"]; }

							// FirstSentToEngineeringDate
							if (oDataReader["FirstSentToEngineeringDate"] != System.DBNull.Value) { oQD.FirstSentToEngineeringDate = Convert.ToDateTime(oDataReader["FirstSentToEngineeringDate"]); }

							// OrderDateTime
							if (oDataReader["OrderDateTime"] != System.DBNull.Value) { oQD.OrderDateTime = Convert.ToDateTime(oDataReader["OrderDateTime"]);}

							// SourceQuoteID
							if (oDataReader["SourceQuoteID"] != System.DBNull.Value) { oQD.SourceQuoteID = (System.Guid)oDataReader["SourceQuoteID"];}

							//SiteMeasurementDate
							if (oDataReader["SiteMeasurementDate"] != System.DBNull.Value) { oQD.SiteMeasurementDate = Convert.ToDateTime(oDataReader["SiteMeasurementDate"]); }

							//SiteMeasurementStatus
							if (oDataReader["SiteMeasurementStatus"] != System.DBNull.Value)
							{ oQD.SiteMeasurementStatus = (TormeVex.Quotation.SiteMeasurementStatuses)Convert.ToInt32(oDataReader["SiteMeasurementStatus"]); }

							//ClientIntegrationID
							if (oDataReader["ClientIntegrationID"] != System.DBNull.Value) { oQD.ClientIntegrationID = oDataReader["ClientIntegrationID"].ToString(); }

							//ClientIntegrationID2
							if (oDataReader["ClientIntegrationID2"] != System.DBNull.Value) { oQD.ClientIntegrationID2 = oDataReader["ClientIntegrationID2"].ToString(); }

							//Lot
							if (oDataReader["Field1"] != System.DBNull.Value) { oQD.Lot = oDataReader["Field1"].ToString(); }

							//Block
							if (oDataReader["Field2"] != System.DBNull.Value) { oQD.Block = oDataReader["Field2"].ToString(); }

							//Model
							if (oDataReader["Field3"] != System.DBNull.Value) { oQD.Model = oDataReader["Field3"].ToString(); }
							
							// QuoteVerificationStatus
							if (oDataReader["QuoteVerificationStatus"] != System.DBNull.Value)
							{ oQD.QuoteVerificationStatus = (TormeVex.Quotation.QuoteVerificationStatuses)Convert.ToInt32(oDataReader["QuoteVerificationStatus"]); }

							// QuoteVerificationCompletedUserID
							if (oDataReader["QuoteVerificationCompletedUserID"] != System.DBNull.Value)
							{ oQD.QuoteVerificationCompletedUserID = (System.Guid)oDataReader["QuoteVerificationCompletedUserID"]; }

							// QuoteVerificationStatusModifiedUserID
							if (oDataReader["QuoteVerificationStatusModifiedUserID"] != System.DBNull.Value)
							{ oQD.QuoteVerificationStatusModifiedUserID = (System.Guid)oDataReader["QuoteVerificationStatusModifiedUserID"]; }

							//ForceQuoteVerification
							if (oDataReader["ForceQuoteVerification"] != System.DBNull.Value) { oQD.ForceQuoteVerification = Convert.ToBoolean(Convert.ToByte(oDataReader["ForceQuoteVerification"])); }

							// ConstructionType and ConstructionSubType are exposed on the quote as
							// BusinessSegment and OrderType.
							if (oDataReader["ConstructionType"] != System.DBNull.Value) { oQD.BusinessSegment = Convert.ToInt32(oDataReader["ConstructionType"]); }
							if (oDataReader["ConstructionSubType"] != System.DBNull.Value) { oQD.OrderType = Convert.ToInt32(oDataReader["ConstructionSubType"]); }
							if (oDataReader["CurrencyID"] != System.DBNull.Value) { oQD.CurrencyID = Convert.ToInt32(oDataReader["CurrencyID"]); }

							// The null test names TotalSurtax and the read names TotalSurTax; both
							// reach the same column through the case-insensitive lookup. The value
							// stays decimal, unlike the double totals above.
							if (oDataReader["TotalSurtax"] != System.DBNull.Value) { oQD.TotalSurtaxAmt = Convert.ToDecimal(oDataReader["TotalSurTax"]); }
							if (oDataReader["WorkflowQueueStatus"] != System.DBNull.Value) { oQD.WorkflowQueueQuoteStatus = Convert.ToInt32(oDataReader["WorkflowQueueStatus"]); }
							if (oDataReader["WorkflowQueueLastChangedDate"] != System.DBNull.Value) { oQD.WorkflowQueueLastChangedDate = Convert.ToDateTime(oDataReader["WorkflowQueueLastChangedDate"]); }
							// ServiceType is converted to int and then cast to the enum, so any
							// integer-typed column value is accepted.
							if (oDataReader["ServiceType"] != System.DBNull.Value) { oQD.ServiceType = (ServiceTypes)Convert.ToInt32(oDataReader["ServiceType"]); }

							if (oDataReader["PKCustomSetupChargeRemoved"] != System.DBNull.Value) { oQD.PKCustomSetupChargeRemoved = Convert.ToBoolean(oDataReader["PKCustomSetupChargeRemoved"]); }

							if (oDataReader["AllLinesPastLRD"] != System.DBNull.Value) { oQD.AllLinesPastLRD = Convert.ToBoolean(oDataReader["AllLinesPastLRD"]); }

							if (oDataReader["RetentionBillDate"] != System.DBNull.Value) { oQD.RetentionBillDate = Convert.ToDateTime(oDataReader["RetentionBillDate"]); }
							
							if (oDataReader["ShippingBranchID"] != System.DBNull.Value) { oQD.ShippingBranchID = (System.Guid)oDataReader["ShippingBranchID"]; }
                            
                            if (oDataReader["Canceled"] != System.DBNull.Value) 
                            { 
                                // The loaded value is copied into PreviousCancelledStatus as well,
                                // so right after loading both properties agree. A null Canceled
                                // leaves both as they were.
                                oQD.Cancled = (TormeVex.Quotation.CanceledStatus)Convert.ToInt32(oDataReader["Canceled"]);
                                oQD.PreviousCancelledStatus = oQD.Cancled;
                            }

							// Reached only after every read in the row succeeds; an exception in
							// any earlier read propagates out of the method.
							blnReturn = true;
						}
					}
					finally
					{
						// Disposing the reader closes it, which frees oConn for the commands run
						// by the loaders after these blocks.
						if (oDataReader != null) { oDataReader.Dispose(); }
					}
				}
				finally
				{
					if (oComm != null) {oComm.Dispose();}
				}

                // Every loader from here on runs one after another on the same open connection and
                // is keyed on oQD.QuotationID. They run even when the header query found no row.
                // The price book name is fetched only for a nonzero PriceBook, and the two-step
                // markup type only for a non-empty TwoStepCompanyID.
                LoadQuotes2Fields(oQD, oConn);

				//Load ParentQuotes
				oQD.ParentQuotes = LoadParentQuotes(oQD.QuotationID, oConn); 

				//Load ChildQuotes
				oQD.ChildQuotes = LoadChildQuotes(oQD.QuotationID, null, oConn); 
				
				//Setup Charges -- this needs to be loaded from the DB instead of the quote header because 
				//of an issue with setup charges - IS NOT SERIALIZABLE IF MORE THAN 5 - big array size
				oQD.SetupCharges = LoadSetupCharges(oQD.QuotationID, oConn); 

				//load warranty
				oQD.WarrantyInfo = LoadWarrantyInfo(oQD.QuotationID, oConn);

                //Load Managed Accessory.
				oQD.ManagedAccessories = LoadManagedAccessories(oQD.QuotationID, oConn);

				//this code loads the price book backend name after the pricebook has been loaded
				if (oQD.PriceBook != 0)
				{ oQD.PriceBookBackendName = this.GetPriceBookObjectWithConnection(oQD.PriceBook, oConn).BackendName; }

				//this code loads the twostep markup price type
				if (oQD.TwoStepCompanyID != System.Guid.Empty)
				{ oQD.TwoStepCompanyMarkupPriceType = GetTwoStepCompanyMarkupPriceType(oQD.TwoStepCompanyID, oConn); }

                //this loads all of the associatedquotegroups
                oQD.AssociatedProductGroups = GetAssociatedProductGroups(oQD.QuotationID, oConn);
			}
			finally
			{
				// This runs on success and on exception, so the connection shared by every loader
				// is closed before the method returns or rethrows.
				if (oConn != null) {oConn.Dispose();}
			}

			// True only says a Quotes row matched; it does not report whether the follow-up
			// loaders found any data.
			return blnReturn;															
		}
#endregion // Quotes
    }
}
#endregion
