/*
 * Loads one quote's header from the LoadQuoteV2 stored procedure into a clsQuotation the caller
 * passes in, copying the row column by column, then fills the quote's related collections through
 * other loader methods of this class. oQD must be non-null with QuotationID already set, and it is
 * changed in place rather than returned. Compressed columns are expanded with Zip.UnZipData, and
 * stored objects are rebuilt with LoadSerialization. One SqlConnection is opened and used in turn
 * by the header reader and then by each later loader, and the finally block disposes it whether
 * the load finishes or throws.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Runtime.Caching;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.Email;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using TormeVex.Security;
using ZALDETIA.IDataAccess;
using Newtonsoft.Json;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		/// <summary>
		/// Fills oQD from the LoadQuoteV2 row for oQD.QuotationID, then loads its related
		/// collections on the same connection. Returns true only if at least one header row was
		/// read. Casts that fail are not caught here, so they propagate to the caller, and the
		/// connection is still disposed in finally.
		/// </summary>
		private bool LoadQuoteSchemaVersionTwo(clsQuotation oQD)
		{
			// flag can turn true only at the very end of a row, after all of that row's column
			// reads. With several rows it turns true at the end of the first complete row and
			// stays true. If any row throws, the method exits by exception and never returns the
			// flag.
			bool flag = false;
			// The list is shared across all rows read, so with more than one row ExtraFields holds
			// 10 entries per row.
			ArrayList arrayList = new ArrayList();
			// The connection is created outside try so that finally can reach it. The constructor
			// opens nothing, so a bad connection string fails at the assignment or at Open, inside
			// try, and the connection is still disposed.
			SqlConnection sqlConnection = new SqlConnection();
			// No catch clause follows. Any exception from the connection string, the header read
			// or the later loaders leaves the method after finally has run.
			try
			{
				// sDataBaseLocation holds the connection string, and CommandTimeOut below applies
				// to LoadQuoteV2 only.
				sqlConnection.ConnectionString = this.sDataBaseLocation;
				// Open throws SqlException when the server cannot be reached or the login fails.
				// Nothing of oQD has been changed at that point.
				sqlConnection.Open();
				using (SqlCommand sqlCommand = new SqlCommand("LoadQuoteV2", sqlConnection))
				{
					// SqlCommand.CommandTimeout is counted in seconds, and 0 means wait without
					// limit. A negative value throws ArgumentException here, before the procedure
					// runs.
					sqlCommand.CommandTimeout = CommandTimeOut;
					// With StoredProcedure, the parameter collection binds by name to the
					// procedure's @QuoteID argument, and the command text is taken as the
					// procedure name.
					sqlCommand.CommandType = CommandType.StoredProcedure;
					// The SQL type of @QuoteID is inferred from the runtime type of QuotationID.
					// The value goes to the server as a parameter and is not joined into any SQL
					// text.
					SqlParameter value = new SqlParameter("@QuoteID", oQD.QuotationID);
					sqlCommand.Parameters.Add(value);
					// Every column below is read by name through the reader's indexer, which
					// throws IndexOutOfRangeException for a name the result set lacks. LoadQuoteV2
					// must therefore return every column named here, even for a quote where that
					// column is NULL.
					using (SqlDataReader sqlDataReader = sqlCommand.ExecuteReader())
					{
						// QuoteHeader is replaced before any row is read. It ends up empty when
						// LoadQuoteV2 returns no rows or QuoteHeaderComp is NULL.
						oQD.QuoteHeader = new clsQuoteHeader();
						// Each column that comes back NULL leaves the matching oQD member as it
						// was before the call. Only ShipDate and WasCertified are reset on NULL.
						// oQD.TouchQuote and oQD.TemplateInfo are written through without being
						// created here, so they must already be non-null.
						while (sqlDataReader.Read())
						{
							// default(PersonalInfoTag) gives every field of the struct its zero
							// value. Whatever PIT held before is replaced as a whole, not merged
							// with the new gUserID.
							PersonalInfoTag pt = default(PersonalInfoTag);
							// UserID has no DBNull check. A NULL UserID makes this unboxing cast
							// throw InvalidCastException. PersonalInfoTag is a struct, so it is
							// filled first and then assigned whole; only gUserID is set on it.
							pt.gUserID = (Guid)sqlDataReader["UserID"];
							oQD.PIT = pt;
							// Casting an int to an enum does not check it against the named
							// members. A number with no matching QuoteErrors member is stored as
							// it is, and the same holds for every enum cast in this method.
							object errorStatus = sqlDataReader["ErrorStatus"];
							if (errorStatus != DBNull.Value)
							{
								// Unboxing with (int) needs the column to come back as a SQL int
								// exactly. A smallint or tinyint here throws InvalidCastException.
								// The same rule holds for every (int), (byte), (Guid) and
								// (DateTime) cast on a reader value below.
								oQD.QuoteError = (QuoteErrors)((int)errorStatus);
							}
							object errorStatusMessage = sqlDataReader["ErrorStatusMessage"];
							if (errorStatusMessage != DBNull.Value)
							{
								// The (string) cast needs a character column. Other text fields
								// below use ToString or Convert.ToString, which also accept
								// numbers, GUIDs or dates.
								oQD.QuoteErrorMessage = (string)errorStatusMessage;
							}
							object isAlternateQuote = sqlDataReader["IsAlternateQuote"];
							if (isAlternateQuote != DBNull.Value)
							{
								// Convert.ToBoolean on a bit column returns its value. On any
								// numeric type it gives true for every nonzero value, so a tinyint
								// 2 reads as true. The same holds for every Convert.ToBoolean call
								// on a raw column below.
								oQD.IsAlternateQuote = Convert.ToBoolean(isAlternateQuote);
							}
							object clientTaxCodeID = sqlDataReader["ClientTaxCodeID"];
							if (clientTaxCodeID != DBNull.Value)
							{
								// ClientTaxCodeID is unboxed directly, while CustomerTaxCodeID
								// further down goes through int.Parse of its text. The two accept
								// different column types.
								oQD.ClientTaxCodeID = (int)clientTaxCodeID;
							}
							object teamMember = sqlDataReader["TeamMember"];
							if (teamMember != DBNull.Value)
							{
								oQD.TeamMember = (string)teamMember;
							}
							// A value outside -32768..32767, such as 40000 in an int column, makes
							// Convert.ToInt16 throw OverflowException and ends the whole load.
							object tabletQuoteType = sqlDataReader["TabletQuoteType"];
							if (tabletQuoteType != DBNull.Value)
							{
								// Convert.ToInt16 accepts any integer column type that fits in a
								// short, which the direct unboxing casts elsewhere do not.
								oQD.TouchQuote.QuoteType = (TabletQuoteType)((int)Convert.ToInt16(tabletQuoteType));
							}
							object followupDate = sqlDataReader["FollowupDate"];
							if (followupDate != DBNull.Value)
							{
								// A boxed DateTime unboxes to DateTime? without trouble. Because
								// NULL is filtered out first, this branch only ever assigns a
								// value, never null, and the same holds for YearBuilt and
								// SecondMeasureCompleteDate.
								oQD.TouchQuote.FollowupDate = (DateTime?)followupDate;
							}
							object integrationNotes = sqlDataReader["IntegrationNotes"];
							if (integrationNotes != DBNull.Value)
							{
								oQD.TouchQuote.Notes = (string)integrationNotes;
							}
							object yearBuilt = sqlDataReader["YearBuilt"];
							if (yearBuilt != DBNull.Value)
							{
								oQD.TouchQuote.YearBuilt = (DateTime?)yearBuilt;
							}
							object integrationSpecialConsiderations = sqlDataReader["IntegrationSpecialConsiderations"];
							if (integrationSpecialConsiderations != DBNull.Value)
							{
								oQD.TouchQuote.SpecialConsiderations = (string)integrationSpecialConsiderations;
							}
							object secondMeasureStatus = sqlDataReader["SecondMeasureStatus"];
							if (secondMeasureStatus != DBNull.Value)
							{
								oQD.TouchQuote.SecondMeasureStatus = (SecondMeasureStatus)((int)Convert.ToInt16(secondMeasureStatus));
							}
							object secondMeasureCompleteDate = sqlDataReader["SecondMeasureCompleteDate"];
							if (secondMeasureCompleteDate != DBNull.Value)
							{
								oQD.TouchQuote.SecondMeasureCompleteDate = (DateTime?)secondMeasureCompleteDate;
							}
							object eventID = sqlDataReader["EventID"];
							if (eventID != DBNull.Value)
							{
								// EventID and CustomerPaymentTermsID need an int column exactly. A
								// bigint column throws here, whereas RevisionNumber and similar
								// fields, read through Convert.ToInt32, would accept it.
								oQD.EventID = (int)eventID;
							}
							object customerPaymentTermsID = sqlDataReader["CustomerPaymentTermsID"];
							if (customerPaymentTermsID != DBNull.Value)
							{
								oQD.CustomerPaymentTermsID = (int)customerPaymentTermsID;
							}
							object flagStatus = sqlDataReader["FlagStatus"];
							if (flagStatus != DBNull.Value)
							{
								oQD.QuoteFlag = (QuoteFlags)((int)flagStatus);
							}
							object flagMessageComp = sqlDataReader["FlagMessageComp"];
							if (flagMessageComp != DBNull.Value)
							{
								// The (byte[]) cast needs a binary or varbinary column. The bytes
								// go through Zip.UnZipData before they are stored, and an
								// exception from that call leaves the load unfinished.
								oQD.QuoteFlagMessage = Zip.UnZipData((byte[])flagMessageComp);
							}
							object rushtiny = sqlDataReader["rushtiny"];
							if (rushtiny != DBNull.Value)
							{
								oQD.Rush = Convert.ToBoolean(rushtiny);
							}
							object hold = sqlDataReader["Hold"];
							if (hold != DBNull.Value)
							{
								oQD.Hold = Convert.ToBoolean(hold);
							}
							object note = sqlDataReader["Note"];
							if (note != DBNull.Value)
							{
								// Notes is set here from Note and set again later from a second
								// read of the same column. Both reads expand the same bytes.
								oQD.Notes = Zip.UnZipData((byte[])note);
							}
							object projectOwnerComp = sqlDataReader["ProjectOwnerComp"];
							if (projectOwnerComp != DBNull.Value)
							{
								// ProjectOwner is replaced with a new object only when the column
								// has data. Otherwise any existing ProjectOwner on oQD is kept.
								oQD.ProjectOwner = new ClientsStruct();
								// A new ClientsStruct is built before LoadSerialization runs, so
								// data from a previous ProjectOwner cannot carry into the new one.
								oQD.ProjectOwner.LoadSerialization(Zip.UnZipData((byte[])projectOwnerComp));
							}
							object canceledTiny = sqlDataReader["CanceledTiny"];
							if (canceledTiny != DBNull.Value)
							{
								// PreviousCancelledStatus starts equal to the loaded status. Both
								// are left unchanged when the column is NULL.
								oQD.Cancled = (CanceledStatus)Convert.ToInt32(canceledTiny);
								// Right after a load where CanceledTiny is not NULL, Cancled and
								// PreviousCancelledStatus compare equal. Convert.ToInt32 accepts
								// any integer column here, not only int.
								oQD.PreviousCancelledStatus = oQD.Cancled;
							}
							object skipCreditHoldTiny = sqlDataReader["SkipCreditHoldTiny"];
							if (skipCreditHoldTiny != DBNull.Value)
							{
								oQD.SkipCreditHold = Convert.ToBoolean(skipCreditHoldTiny);
							}
							object lastServerUpdate = sqlDataReader["LastServerUpdate"];
							if (lastServerUpdate != DBNull.Value)
							{
								// LastServerUpdate, OrderAcknowledgementDate, CreationDate and the
								// other direct (DateTime) casts need a date or datetime column. A
								// datetimeoffset or text column throws InvalidCastException.
								oQD.LastServerUpdate = (DateTime)lastServerUpdate;
							}
							object markupType = sqlDataReader["MarkupType"];
							if (markupType != DBNull.Value)
							{
								// Unboxing straight to the enum works only when the column's boxed
								// type matches the enum's underlying type. QuoteType, ChildType
								// and QuoteLocation follow the same rule.
								oQD.MarkupType = (MarkupTypes)markupType;
							}
							object readOnly = sqlDataReader["ReadOnly"];
							if (readOnly != DBNull.Value)
							{
								oQD.ReadOnly = Convert.ToBoolean(readOnly);
							}
							object quoteType = sqlDataReader["QuoteType"];
							if (quoteType != DBNull.Value)
							{
								oQD.QuoteType = (QuoteTypes)quoteType;
							}
							object childType = sqlDataReader["ChildType"];
							if (childType != DBNull.Value)
							{
								oQD.ChildType = (ChildQuoteTypes)childType;
							}
							object custom1Tiny = sqlDataReader["Custom1Tiny"];
							if (custom1Tiny != DBNull.Value)
							{
								// (byte) unboxing succeeds only for a tinyint column. A smallint
								// or int column holding 5 still throws InvalidCastException. This
								// applies to Custom1Tiny through Custom6Tiny alike.
								oQD.Custom1Tiny = (byte)custom1Tiny;
							}
							object custom2Tiny = sqlDataReader["Custom2Tiny"];
							if (custom2Tiny != DBNull.Value)
							{
								oQD.Custom2Tiny = (byte)custom2Tiny;
							}
							object custom3Tiny = sqlDataReader["Custom3Tiny"];
							if (custom3Tiny != DBNull.Value)
							{
								oQD.Custom3Tiny = (byte)custom3Tiny;
							}
							object custom4Tiny = sqlDataReader["Custom4Tiny"];
							if (custom4Tiny != DBNull.Value)
							{
								oQD.Custom4Tiny = (byte)custom4Tiny;
							}
							object custom5Tiny = sqlDataReader["Custom5Tiny"];
							if (custom5Tiny != DBNull.Value)
							{
								oQD.Custom5Tiny = (byte)custom5Tiny;
							}
							object custom6Tiny = sqlDataReader["Custom6Tiny"];
							if (custom6Tiny != DBNull.Value)
							{
								oQD.Custom6Tiny = (byte)custom6Tiny;
							}
							object twoStepCompanyID = sqlDataReader["TwoStepCompanyID"];
							if (twoStepCompanyID != DBNull.Value)
							{
								// TwoStepCompanyID decides after the reader closes whether the
								// two-step company lookups run. A NULL column leaves the earlier
								// value, so a non-empty ID already on oQD still triggers them.
								oQD.TwoStepCompanyID = (Guid)twoStepCompanyID;
							}
							object shippingMethodID = sqlDataReader["ShippingMethodID"];
							if (shippingMethodID != DBNull.Value)
							{
								oQD.ShippingMethodID = (Guid)shippingMethodID;
							}
							object payTermsCode = sqlDataReader["PayTermsCode"];
							if (payTermsCode != DBNull.Value)
							{
								oQD.PayTermsCode = (string)payTermsCode;
							}
							object salesRepCode = sqlDataReader["SalesRepCode"];
							if (salesRepCode != DBNull.Value)
							{
								oQD.SalesRepCode = (string)salesRepCode;
							}
							object fOB = sqlDataReader["FOB"];
							if (fOB != DBNull.Value)
							{
								// FOB is unboxed as int and then cast to the enum. Unlike the
								// direct enum unboxing used for MarkupType, this works whatever
								// FOB's underlying type is, provided the column is a SQL int.
								oQD.FOB = (FOB)((int)fOB);
							}
							object depositRequiredTiny = sqlDataReader["DepositRequiredTiny"];
							if (depositRequiredTiny != DBNull.Value)
							{
								oQD.DepositRequired = Convert.ToBoolean(depositRequiredTiny);
							}
							object depositReceivedTiny = sqlDataReader["DepositReceivedTiny"];
							if (depositReceivedTiny != DBNull.Value)
							{
								oQD.DepositReceived = Convert.ToBoolean(depositReceivedTiny);
							}
							object preferencesComp = sqlDataReader["PreferencesComp"];
							if (preferencesComp != DBNull.Value)
							{
								// Preferences holds whatever Zip.UnZipData returns for the column
								// bytes. No deserialization happens at this step.
								oQD.Preferences = Zip.UnZipData((byte[])preferencesComp);
							}
							object orderAcknowledgementDate = sqlDataReader["OrderAcknowledgementDate"];
							if (orderAcknowledgementDate != DBNull.Value)
							{
								oQD.OrderAcknowledgementDate = (DateTime)orderAcknowledgementDate;
							}
							object sendOrderAcknowledgementTiny = sqlDataReader["SendOrderAcknowledgementTiny"];
							if (sendOrderAcknowledgementTiny != DBNull.Value)
							{
								oQD.SendOrderAcknowledgement = Convert.ToBoolean(sendOrderAcknowledgementTiny);
							}
							object orderAcknowledgementType = sqlDataReader["OrderAcknowledgementType"];
							if (orderAcknowledgementType != DBNull.Value)
							{
								oQD.OrderAcknowledgementType = (OrderAcknowledgementTypes)((int)orderAcknowledgementType);
							}
							object clientID = sqlDataReader["ClientID"];
							if (clientID != DBNull.Value)
							{
								// ClientID is passed to GetQuoteCustomerPriceItems when
								// promotional pricing is on. A NULL column leaves the ClientID oQD
								// already held for that call.
								oQD.ClientID = (Guid)clientID;
							}
							object quoteNumber = sqlDataReader["QuoteNumber"];
							if (quoteNumber != DBNull.Value)
							{
								// The QuoteNumber column lands in UserQuoteNumber, and QuoteName
								// lands in QuotationName further down. Column and property names
								// differ for both.
								oQD.UserQuoteNumber = (string)quoteNumber;
							}
							object projectName = sqlDataReader["ProjectName"];
							if (projectName != DBNull.Value)
							{
								oQD.ProjectName = (string)projectName;
							}
							object projectID = sqlDataReader["ProjectID"];
							if (projectID != DBNull.Value)
							{
								// Convert.ToInt32 accepts any numeric column type here, but it
								// throws OverflowException for values outside the int range.
								oQD.ProjectID = Convert.ToInt32(projectID);
							}
							object quoteName = sqlDataReader["QuoteName"];
							if (quoteName != DBNull.Value)
							{
								oQD.QuotationName = (string)quoteName;
							}
							object totalSalesTax = sqlDataReader["TotalSalesTax"];
							if (totalSalesTax != DBNull.Value)
							{
								// The column must be decimal or money for this unboxing.
								// Converting decimal to double can drop digits beyond about 15
								// significant figures.
								oQD.TotalSalesTax = (double)((decimal)totalSalesTax);
							}
							object totalFreightCharges = sqlDataReader["TotalFreightCharges"];
							if (totalFreightCharges != DBNull.Value)
							{
								oQD.TotalFreightCharges = (double)((decimal)totalFreightCharges);
							}
							object hasNoManufacturerLines = sqlDataReader["HasNoManufacturerLines"];
							if (hasNoManufacturerLines != DBNull.Value)
							{
								oQD.HasNoManufacturerLines = Convert.ToBoolean(hasNoManufacturerLines);
							}
							object quoteHeaderComp = sqlDataReader["QuoteHeaderComp"];
							if (quoteHeaderComp != DBNull.Value)
							{
								// QuoteHeader was replaced before the loop, so the XML goes into
								// that new object. With several rows, the last non-NULL
								// QuoteHeaderComp is the one kept.
								oQD.QuoteHeader.QuoteHeaderXML = Zip.UnZipData((byte[])quoteHeaderComp);
							}
							object creationDate = sqlDataReader["CreationDate"];
							if (creationDate != DBNull.Value)
							{
								oQD.CreationDate = (DateTime)creationDate;
							}
							object orderDate = sqlDataReader["OrderDate"];
							if (orderDate != DBNull.Value)
							{
								oQD.OrderDate = (DateTime)orderDate;
							}
							// The orderDate local is reused for FirstOrderDate. OrderDate has
							// already been assigned, so overwriting the local does not touch
							// oQD.OrderDate.
							orderDate = sqlDataReader["FirstOrderDate"];
							if (orderDate != DBNull.Value)
							{
								oQD.FirstOrderDate = (DateTime)orderDate;
							}
							object pOStatus = sqlDataReader["POStatus"];
							if (pOStatus != DBNull.Value)
							{
								// The POStatus column is stored as POStatusCode, unboxed as int
								// and kept as a plain number rather than an enum.
								oQD.POStatusCode = (int)pOStatus;
							}
							object quoteHeaderFieldsChangedTiny = sqlDataReader["QuoteHeaderFieldsChangedTiny"];
							if (quoteHeaderFieldsChangedTiny != DBNull.Value)
							{
								oQD.QuoteHeaderFieldsChanged = Convert.ToBoolean(quoteHeaderFieldsChangedTiny);
							}
							object dateRequestedSmall = sqlDataReader["DateRequestedSmall"];
							// A stored value of exactly 1900-01-01 12:00:00 means no date was
							// requested and becomes DateTime.MinValue. Any other time on that day
							// is kept, so 1900-01-01 08:00:00 stays as read.
							if (dateRequestedSmall != DBNull.Value)
							{
								// The sentinel is noon, not midnight, so 1900-01-01 00:00:00 is
								// kept as read. DateTime equality compares ticks only and ignores
								// Kind, so the Kind of the read value does not affect the match.
								DateTime d = new DateTime(1900, 1, 1, 12, 0, 0, 0);
								// The value is written to oQD first and then read back through the
								// property for the comparison. The check therefore sees whatever
								// DateRequested returns.
								oQD.DateRequested = (DateTime)dateRequestedSmall;
								if (oQD.DateRequested == d)
								{
									oQD.DateRequested = DateTime.MinValue;
								}
							}
							object shipDateSmall = sqlDataReader["ShipDateSmall"];
							if (shipDateSmall != DBNull.Value)
							{
								// Unlike most fields, a NULL ship date is written as
								// DateTime.MinValue rather than leaving the previous value.
								oQD.ShipDate = (DateTime)shipDateSmall;
							}
							else
							{
								oQD.ShipDate = DateTime.MinValue;
							}
							object shippingZoneID = sqlDataReader["ShippingZoneID"];
							if (shippingZoneID != DBNull.Value)
							{
								// ShippingZoneID, ShippingMethodID and the other Guid casts need a
								// uniqueidentifier column. A GUID stored as text throws
								// InvalidCastException instead of being parsed.
								oQD.ShippingZoneID = (Guid)shippingZoneID;
							}
							object dropNumber = sqlDataReader["DropNumber"];
							if (dropNumber != DBNull.Value)
							{
								oQD.DropNumber = (string)dropNumber;
							}
							object loadDateSmall = sqlDataReader["LoadDateSmall"];
							if (loadDateSmall != DBNull.Value)
							{
								oQD.LoadDate = (DateTime)loadDateSmall;
							}
							object completionDateSmall = sqlDataReader["CompletionDateSmall"];
							if (completionDateSmall != DBNull.Value)
							{
								oQD.CompletionDate = (DateTime)completionDateSmall;
							}
							object certificationComp = sqlDataReader["CertificationComp"];
							if (certificationComp != DBNull.Value)
							{
								// XMLCertificate and XMLAcknowledgement both hold decompressed
								// text only. Nothing here parses it as XML.
								oQD.XMLCertificate = Zip.UnZipData((byte[])certificationComp);
							}
							object orderAckComp = sqlDataReader["OrderAckComp"];
							if (orderAckComp != DBNull.Value)
							{
								oQD.XMLAcknowledgement = Zip.UnZipData((byte[])orderAckComp);
							}
							object additionalFieldsComp = sqlDataReader["AdditionalFieldsComp"];
							if (additionalFieldsComp != DBNull.Value)
							{
								oQD.AdditionalFields = Zip.UnZipData((byte[])additionalFieldsComp);
							}
							object contactComp = sqlDataReader["ContactComp"];
							if (contactComp != DBNull.Value)
							{
								// clientinfo is rebuilt from the stored serialization. When
								// ContactComp is NULL, the existing clientinfo is kept.
								oQD.clientinfo = new ClientsStruct();
								// clientinfo is filled by LoadSerialization on a fresh object, so
								// fields absent from the stored data keep the defaults of a new
								// ClientsStruct rather than earlier values.
								oQD.clientinfo.LoadSerialization(Zip.UnZipData((byte[])contactComp));
							}
							// ProjectOwnerComp is read and deserialized a second time into another
							// new ClientsStruct. That object replaces the one built earlier in the
							// same row, and both are built from the same bytes.
							object projectOwnerCompAgain = sqlDataReader["ProjectOwnerComp"];
							if (projectOwnerCompAgain != DBNull.Value)
							{
								oQD.ProjectOwner = new ClientsStruct();
								oQD.ProjectOwner.LoadSerialization(Zip.UnZipData((byte[])projectOwnerCompAgain));
							}
							object pONumber = sqlDataReader["PONumber"];
							if (pONumber != DBNull.Value)
							{
								oQD.PONumber = (string)pONumber;
							}
							object cPRNumber = sqlDataReader["CPRNumber"];
							if (cPRNumber != DBNull.Value)
							{
								oQD.CPRNumber = (string)cPRNumber;
							}
							object customerDeliveryDate = sqlDataReader["CustomerDeliveryDate"];
							if (customerDeliveryDate != DBNull.Value)
							{
								oQD.CustomerDeliveryDate = (DateTime)customerDeliveryDate;
							}
							object dealerPONumber = sqlDataReader["DealerPONumber"];
							if (dealerPONumber != DBNull.Value)
							{
								oQD.DealerPONumber = (string)dealerPONumber;
							}
							object integrationID = sqlDataReader["IntegrationID"];
							if (integrationID != DBNull.Value)
							{
								// Convert.ToString accepts any column type. An int 42 becomes
								// "42", and a date is formatted with the current culture.
								oQD.IntegrationID = Convert.ToString(integrationID);
							}
							object integrationID2 = sqlDataReader["IntegrationID2"];
							if (integrationID2 != DBNull.Value)
							{
								oQD.IntegrationID2 = Convert.ToString(integrationID2);
							}
							object integrationIDINT = sqlDataReader["IntegrationIDINT"];
							if (integrationIDINT != DBNull.Value)
							{
								// Convert.ToInt64 accepts int, bigint or decimal columns. A
								// decimal is rounded half to even, so 2.5 becomes 2 and 3.5
								// becomes 4. The Convert.ToInt32 calls elsewhere round the same
								// way.
								oQD.IntegrationIDINT = Convert.ToInt64(integrationIDINT);
							}
							object integrationIDINT2 = sqlDataReader["IntegrationIDINT2"];
							if (integrationIDINT2 != DBNull.Value)
							{
								oQD.IntegrationIDINT2 = Convert.ToInt64(integrationIDINT2);
							}
							object jobSiteID = sqlDataReader["JobSiteID"];
							if (jobSiteID != DBNull.Value)
							{
								oQD.JobSiteID = (Guid)jobSiteID;
							}
							object trackingNumber = sqlDataReader["TrackingNumber"];
							if (trackingNumber != DBNull.Value)
							{
								oQD.TrackingNumber = (string)trackingNumber;
							}
							object revisionNumber = sqlDataReader["RevisionNumber"];
							if (revisionNumber != DBNull.Value)
							{
								// RevisionNumber, ChangeOrderNumber and PromotionID use
								// Convert.ToInt32, so a smallint, tinyint or in-range bigint
								// column works, unlike the direct (int) unboxing.
								oQD.RevisionNumber = Convert.ToInt32(revisionNumber);
							}
							object changeOrderNumber = sqlDataReader["ChangeOrderNumber"];
							if (changeOrderNumber != DBNull.Value)
							{
								oQD.ChangeOrderNumber = Convert.ToInt32(changeOrderNumber);
							}
							object promotionID = sqlDataReader["PromotionID"];
							if (promotionID != DBNull.Value)
							{
								oQD.PromotionID = Convert.ToInt32(promotionID);
							}
							object expirationDate = sqlDataReader["ExpirationDate"];
							if (expirationDate != DBNull.Value)
							{
								// Convert.ToDateTime returns a DateTime column unchanged. A string
								// column would be parsed with the current culture.
								oQD.ExpirationDate = Convert.ToDateTime(expirationDate);
							}
							object totalDealerSH = sqlDataReader["TotalDealerSH"];
							if (totalDealerSH != DBNull.Value)
							{
								oQD.TotalDealerSH = Convert.ToDouble(totalDealerSH);
							}
							object totalDealerH = sqlDataReader["TotalDealerH"];
							if (totalDealerH != DBNull.Value)
							{
								oQD.TotalDealerH = Convert.ToDouble(totalDealerH);
							}
							object totalDealerMisc = sqlDataReader["TotalDealerMisc"];
							if (totalDealerMisc != DBNull.Value)
							{
								oQD.TotalDealerMisc = Convert.ToDouble(totalDealerMisc);
							}
							object totalDealerTax = sqlDataReader["TotalDealerTax"];
							if (totalDealerTax != DBNull.Value)
							{
								// The TotalDealerTax column goes into TotalDealerTax1, and the
								// TotalDealerTaxOverRide column into TotalDealerTax1OverRide.
								oQD.TotalDealerTax1 = Convert.ToDouble(totalDealerTax);
							}
							object totalDealerTax2 = sqlDataReader["TotalDealerTax2"];
							if (totalDealerTax2 != DBNull.Value)
							{
								oQD.TotalDealerTax2 = Convert.ToDouble(totalDealerTax2);
							}
							object totalDealerSHOverRide = sqlDataReader["TotalDealerSHOverRide"];
							if (totalDealerSHOverRide != DBNull.Value)
							{
								oQD.TotalDealerSHOverRide = Convert.ToBoolean(totalDealerSHOverRide);
							}
							object totalDealerMiscOverRide = sqlDataReader["TotalDealerMiscOverRide"];
							if (totalDealerMiscOverRide != DBNull.Value)
							{
								oQD.TotalDealerMiscOverRide = Convert.ToBoolean(totalDealerMiscOverRide);
							}
							object totalDealerTaxOverRide = sqlDataReader["TotalDealerTaxOverRide"];
							if (totalDealerTaxOverRide != DBNull.Value)
							{
								oQD.TotalDealerTax1OverRide = Convert.ToBoolean(totalDealerTaxOverRide);
							}
							object totalDealerHOverRide = sqlDataReader["TotalDealerHOverRide"];
							if (totalDealerHOverRide != DBNull.Value)
							{
								oQD.TotalDealerHOverRide = Convert.ToBoolean(totalDealerHOverRide);
							}
							object totalDealerTax2OverRide = sqlDataReader["TotalDealerTax2OverRide"];
							if (totalDealerTax2OverRide != DBNull.Value)
							{
								oQD.TotalDealerTax2OverRide = Convert.ToBoolean(totalDealerTax2OverRide);
							}
							// Reads field1 through field10, so each row adds exactly 10 entries. A
							// NULL column adds an empty string, which keeps the positions fixed:
							// ExtraFields[0] is always field1.
							for (int i = 1; i < 11; i++)
							{
								// Names are built as field1 through field10. The loop bounds give
								// i = 1..10, so no field0 or field11 is requested.
								object field = sqlDataReader["field" + i.ToString()];
								string item;
								if (field != DBNull.Value)
								{
									// The (string) cast needs a character column for every one of
									// the ten fields. A numeric extra field throws instead of
									// being converted.
									item = (string)field;
								}
								else
								{
									item = "";
								}
								arrayList.Add(item);
							}
							// ToArray(typeof(string)) creates a string[], so the cast succeeds.
							// Each row builds a new array from every entry added so far, so after
							// a second row ExtraFields has length 20 and the first-row array is no
							// longer the one on oQD.
							oQD.ExtraFields = (string[])arrayList.ToArray(typeof(string));
							object quoteLocation = sqlDataReader["QuoteLocation"];
							if (quoteLocation != DBNull.Value)
							{
								// QuoteLocation is unboxed straight to the enum. The column's
								// boxed type must match the enum's underlying type, so an
								// int-based enum needs an int column.
								oQD.Location = (QuoteLocations)quoteLocation;
							}
							// status and preserverprocessingstatus have no DBNull check. Either
							// one being NULL throws, and both must unbox to QuoteStatus's
							// underlying type.
							oQD.Status = (QuoteStatus)sqlDataReader["status"];
							oQD.PreServerProcessingStatus = (QuoteStatus)sqlDataReader["preserverprocessingstatus"];
							object manufacturingStatus = sqlDataReader["ManufacturingStatus"];
							if (manufacturingStatus != DBNull.Value)
							{
								// ManufacturingStatus goes through Convert.ToInt32 before the enum
								// cast, so any integer column type works. Out-of-range numbers are
								// still stored without a check.
								oQD.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(manufacturingStatus);
							}
							object earliestLRD = sqlDataReader["EarliestLRD"];
							if (earliestLRD != DBNull.Value)
							{
								// The EarliestLRD column is stored as
								// EarliestLastRevisionDateFromServer.
								oQD.EarliestLastRevisionDateFromServer = (DateTime)earliestLRD;
							}
							object opportunityComp = sqlDataReader["OpportunityComp"];
							if (opportunityComp != DBNull.Value)
							{
								// A new Opportunity replaces any earlier one before
								// deserialization. When OpportunityComp is NULL the existing
								// Opportunity, null or not, is left alone.
								oQD.Opportunity = new Opportunity();
								oQD.Opportunity.LoadSerialization(Zip.UnZipData((byte[])opportunityComp));
								// The AccountStatus column is used only when the deserialized
								// opportunity has none, so a non-empty serialized value always
								// wins. It is never read when OpportunityComp is NULL.
								object accountStatus = sqlDataReader["AccountStatus"];
								// The null test comes first, and && short-circuits, so Length is
								// read only on a non-null AccountStatus.
								if (accountStatus != DBNull.Value && (oQD.Opportunity.AccountStatus == null || oQD.Opportunity.AccountStatus.Length == 0))
								{
									// ToString stores the column's text form whatever its SQL
									// type, so a number 3 is stored as "3".
									oQD.Opportunity.AccountStatus = accountStatus.ToString();
								}
							}
							object windowStore = sqlDataReader["WindowStore"];
							if (windowStore != DBNull.Value)
							{
								// WindowStore is preset to -1 so that a value Convert.ToInt32
								// rejects is left as -1 rather than failing the load. For example,
								// a non-numeric string or a number outside the int range gives -1.
								oQD.WindowStore = -1;
								try
								{
									// A double or decimal column is rounded half to even by
									// Convert.ToInt32, so 2.5 gives 2 here, not -1.
									oQD.WindowStore = Convert.ToInt32(windowStore);
								}
								catch
								{
								}
							}
							object prefinishSelected = sqlDataReader["PrefinishSelected"];
							if (prefinishSelected != DBNull.Value)
							{
								oQD.PrefinishSelected = Convert.ToBoolean(prefinishSelected);
							}
							object prefinishDefaulted = sqlDataReader["PrefinishDefaulted"];
							if (prefinishDefaulted != DBNull.Value)
							{
								oQD.PrefinishDefaulted = Convert.ToBoolean(prefinishDefaulted);
							}
							object wasCertified = sqlDataReader["WasCertified"];
							if (wasCertified != DBNull.Value)
							{
								// The (int) unboxing needs an int column. A bit or tinyint
								// WasCertified column throws InvalidCastException rather than
								// reading as 1.
								oQD.WasCertified = (int)wasCertified;
							}
							else
							{
								// A NULL WasCertified is stored as 0 rather than keeping the
								// previous value.
								oQD.WasCertified = 0;
							}
							object nextItemID = sqlDataReader["NextItemID"];
							if (nextItemID != DBNull.Value)
							{
								// NextItemID is unboxed as int, while NextChildNumber just below
								// uses Convert.ToInt32 and accepts other integer types.
								oQD.NextItemID = (int)nextItemID;
							}
							object nextChildNumber = sqlDataReader["NextChildNumber"];
							if (nextChildNumber != DBNull.Value)
							{
								oQD.NextChildNumber = Convert.ToInt32(nextChildNumber);
							}
							object authorizationNumber = sqlDataReader["AuthorizationNumber"];
							if (authorizationNumber != DBNull.Value)
							{
								// AuthorizationNumber takes the column's text form. A numeric
								// column of 1234 gives "1234".
								oQD.AuthorizationNumber = authorizationNumber.ToString();
							}
							object quoteHeaderExpandableField = sqlDataReader["QuoteHeaderExpandableField"];
							if (quoteHeaderExpandableField != DBNull.Value)
							{
								oQD.QuoteHeaderExpandableField = (int)quoteHeaderExpandableField;
							}
							object quoteHeaderExpandableDateField = sqlDataReader["QuoteHeaderExpandableDateField"];
							if (quoteHeaderExpandableDateField != DBNull.Value)
							{
								// The date column is read back through its text form, so the value
								// depends on a culture round-trip rather than a direct cast.
								oQD.QuoteHeaderExpandableDateField = DateTime.Parse(quoteHeaderExpandableDateField.ToString());
							}
							object quoteHeaderExpandableBitField = sqlDataReader["QuoteHeaderExpandableBitField"];
							if (quoteHeaderExpandableBitField != DBNull.Value)
							{
								oQD.QuoteHeaderExpandableBitField = Convert.ToBoolean(quoteHeaderExpandableBitField);
							}
							object priceBookID = sqlDataReader["PriceBookID"];
							if (priceBookID != DBNull.Value)
							{
								// PriceBook picks up the column value, and after the reader closes
								// a nonzero PriceBook triggers the backend-name lookup.
								oQD.PriceBook = (int)priceBookID;
							}
							object quoteTemplateID = sqlDataReader["QuoteTemplateID"];
							if (quoteTemplateID != DBNull.Value)
							{
								oQD.QuoteTemplateID = (int)quoteTemplateID;
							}
							object shipHash = sqlDataReader["ShipHash"];
							if (shipHash != DBNull.Value)
							{
								// ShipHash is stored as the text form of the column, whatever its
								// SQL type.
								oQD.ShipHash = shipHash.ToString();
							}
							object wasBooked = sqlDataReader["WasBooked"];
							if (wasBooked != DBNull.Value)
							{
								oQD.WasBooked = Convert.ToBoolean(wasBooked);
							}
							object forecast = sqlDataReader["Forecast"];
							if (forecast != DBNull.Value)
							{
								oQD.Forecast = Convert.ToBoolean(forecast);
							}
							object contractDate = sqlDataReader["ContractDate"];
							if (contractDate != DBNull.Value)
							{
								// The contractDate local is reused just below for BookDate.
								// ContractDate has already been assigned at that point.
								oQD.ContractDate = (DateTime)contractDate;
							}
							contractDate = sqlDataReader["BookDate"];
							if (contractDate != DBNull.Value)
							{
								oQD.BookDate = (DateTime)contractDate;
							}
							object paymentDiscountPercent = sqlDataReader["PaymentDiscountPercent"];
							if (paymentDiscountPercent != DBNull.Value)
							{
								// Parsing the ToString of the value uses the current culture for
								// both the formatting and the parsing. A decimal 12.5 therefore
								// round-trips as 12.5 whatever the decimal separator is. The same
								// applies to the other double.Parse, float.Parse, int.Parse and
								// DateTime.Parse calls below.
								oQD.PaymentDiscountPercent = double.Parse(paymentDiscountPercent.ToString());
							}
							object paymentDiscountAmount = sqlDataReader["PaymentDiscountAmount"];
							if (paymentDiscountAmount != DBNull.Value)
							{
								oQD.PaymentDiscountAmount = double.Parse(paymentDiscountAmount.ToString());
							}
							object taxRatePercent = sqlDataReader["TaxRatePercent"];
							if (taxRatePercent != DBNull.Value)
							{
								// TaxRatePercent and TaxRateAmount round-trip through text like
								// the payment discount values. A decimal 7.25 becomes the double
								// 7.25.
								oQD.TaxRatePercent = double.Parse(taxRatePercent.ToString());
							}
							object taxRateAmount = sqlDataReader["TaxRateAmount"];
							if (taxRateAmount != DBNull.Value)
							{
								oQD.TaxRateAmount = double.Parse(taxRateAmount.ToString());
							}
							// Note is read and decompressed again, and the result overwrites Notes
							// with the same text as before.
							object noteAgain = sqlDataReader["Note"];
							if (noteAgain != DBNull.Value)
							{
								oQD.Notes = Zip.UnZipData((byte[])noteAgain);
							}
							// PrefinishSelected and PrefinishDefaulted are read a second time.
							// Each read gives the same value as the first, since the row has not
							// changed.
							object prefinishSelectedAgain = sqlDataReader["PrefinishSelected"];
							if (prefinishSelectedAgain != DBNull.Value)
							{
								oQD.PrefinishSelected = Convert.ToBoolean(prefinishSelectedAgain);
							}
							object prefinishDefaultedAgain = sqlDataReader["PrefinishDefaulted"];
							if (prefinishDefaultedAgain != DBNull.Value)
							{
								oQD.PrefinishDefaulted = Convert.ToBoolean(prefinishDefaultedAgain);
							}
							object startedAsPO = sqlDataReader["StartedAsPO"];
							if (startedAsPO != DBNull.Value)
							{
								oQD.StartedAsPO = Convert.ToBoolean(startedAsPO);
							}
							object pOOrderRoutingID = sqlDataReader["POOrderRoutingID"];
							if (pOOrderRoutingID != DBNull.Value)
							{
								// POOrderRoutingID and ClientDisclaimerID are unboxed as int, so
								// both columns must be SQL int exactly.
								oQD.POOrderRoutingID = (int)pOOrderRoutingID;
							}
							object specialRoutingCharge = sqlDataReader["SpecialRoutingCharge"];
							if (specialRoutingCharge != DBNull.Value)
							{
								oQD.SpecialRoutingCharge = Convert.ToDouble(specialRoutingCharge);
							}
							object shipFullOrder = sqlDataReader["ShipFullOrder"];
							if (shipFullOrder != DBNull.Value)
							{
								oQD.ShipFullOrder = Convert.ToBoolean(shipFullOrder);
							}
							object packedforExport = sqlDataReader["PackedforExport"];
							if (packedforExport != DBNull.Value)
							{
								oQD.PackedForExport = Convert.ToBoolean(packedforExport);
							}
							object clientDisclaimerID = sqlDataReader["ClientDisclaimerID"];
							if (clientDisclaimerID != DBNull.Value)
							{
								oQD.ClientDisclaimerID = (int)clientDisclaimerID;
							}
							// float keeps about 7 significant digits, so a stored 12.3456789
							// becomes roughly 12.34568.
							object priceAdjustmentPct = sqlDataReader["PriceAdjustmentPct"];
							if (priceAdjustmentPct != DBNull.Value)
							{
								// The column is named as a percentage but is stored as the float
								// PriceAdjustmentFactor with no scaling. A stored 5 stays 5, not
								// 0.05.
								oQD.PriceAdjustmentFactor = float.Parse(priceAdjustmentPct.ToString());
							}
							object customerTaxCodeID = sqlDataReader["CustomerTaxCodeID"];
							if (customerTaxCodeID != DBNull.Value)
							{
								// int.Parse of the text fails on any fractional form. A decimal
								// column holding 5.0 formats as "5.0" and throws FormatException,
								// while an int column holding 5 parses.
								oQD.CustomerTaxCodeID = int.Parse(customerTaxCodeID.ToString());
							}
							object priceProtectionDate = sqlDataReader["PriceProtectionDate"];
							if (priceProtectionDate != DBNull.Value)
							{
								// DateTime.ToString uses a format without milliseconds, so
								// 10:15:30.500 comes back as 10:15:30 after parsing.
								// QuoteHeaderExpandableDateField loses sub-second parts the same
								// way.
								oQD.PriceProtectionDate = DateTime.Parse(priceProtectionDate.ToString());
							}
							object priceProtection = sqlDataReader["PriceProtection"];
							if (priceProtection != DBNull.Value)
							{
								oQD.PriceProtection = Convert.ToBoolean(priceProtection);
							}
							object priceProtectionStatus = sqlDataReader["PriceProtectionStatus"];
							if (priceProtectionStatus != DBNull.Value)
							{
								// Convert.ToInt32 accepts any integer column, and the enum cast
								// stores out-of-range numbers unchanged.
								oQD.PriceProtectionStatus = (PriceProtectionStatuses)Convert.ToInt32(priceProtectionStatus);
							}
							object specialOrderApproval = sqlDataReader["SpecialOrderApproval"];
							if (specialOrderApproval != DBNull.Value)
							{
								oQD.SpecialOrderApproval = Convert.ToBoolean(specialOrderApproval);
							}
							object specialOrderApprovalNotes = sqlDataReader["SpecialOrderApprovalNotes"];
							if (specialOrderApprovalNotes != DBNull.Value)
							{
								// SpecialOrderApprovalNotes and SpecialOrderExtraFieldsXml are
								// expanded by Zip.UnZipData like the other compressed columns.
								oQD.SpecialOrderApprovalNotes = Zip.UnZipData((byte[])specialOrderApprovalNotes);
							}
							object specialOrderAttachmentData = sqlDataReader["SpecialOrderAttachmentData"];
							if (specialOrderAttachmentData != DBNull.Value)
							{
								// The attachment bytes are stored as read, not decompressed.
								oQD.SpecialOrderAttachmentData = (byte[])specialOrderAttachmentData;
							}
							object specialOrderAttachmentFileName = sqlDataReader["SpecialOrderAttachmentFileName"];
							if (specialOrderAttachmentFileName != DBNull.Value)
							{
								oQD.SpecialOrderAttachmentFileName = specialOrderAttachmentFileName.ToString();
							}
							object specialOrderExtraFieldsXml = sqlDataReader["SpecialOrderExtraFieldsXml"];
							if (specialOrderExtraFieldsXml != DBNull.Value)
							{
								oQD.SpecialOrderExtraFieldsXml = Zip.UnZipData((byte[])specialOrderExtraFieldsXml);
							}
							object specialOrderProcessComplete = sqlDataReader["SpecialOrderProcessComplete"];
							if (specialOrderProcessComplete != DBNull.Value)
							{
								oQD.SpecialOrderProcessComplete = Convert.ToBoolean(specialOrderProcessComplete);
							}
							object specialOrderQuote = sqlDataReader["SpecialOrderQuote"];
							if (specialOrderQuote != DBNull.Value)
							{
								oQD.SpecialOrderQuote = Convert.ToBoolean(specialOrderQuote);
							}
							object specialOrderQuoteSoft = sqlDataReader["SpecialOrderQuoteSoft"];
							if (specialOrderQuoteSoft != DBNull.Value)
							{
								oQD.SpecialOrderQuoteSoft = Convert.ToBoolean(specialOrderQuoteSoft);
							}
							object specialOrderStatusID = sqlDataReader["SpecialOrderStatusID"];
							if (specialOrderStatusID != DBNull.Value)
							{
								// SpecialOrderStatusID and SpecialOrderWorkStatus go through
								// int.Parse of their text, so an integer column parses, while a
								// fractional decimal such as 2.0 throws FormatException.
								oQD.SpecialOrderStatusID = int.Parse(specialOrderStatusID.ToString());
							}
							object specialOrderUserRequestedReview = sqlDataReader["SpecialOrderUserRequestedReview"];
							if (specialOrderUserRequestedReview != DBNull.Value)
							{
								oQD.SpecialOrderUserRequestedReview = Convert.ToBoolean(specialOrderUserRequestedReview);
							}
							object specialOrderWorkStatus = sqlDataReader["SpecialOrderWorkStatus"];
							if (specialOrderWorkStatus != DBNull.Value)
							{
								oQD.SpecialOrderWorkStatus = (SpecialOrderWorkStatuses)int.Parse(specialOrderWorkStatus.ToString());
							}
							object specialOrderQuantityReapproval = sqlDataReader["SpecialOrderQuantityReapproval"];
							if (specialOrderQuantityReapproval != DBNull.Value)
							{
								oQD.SpecialOrderQuantityReapproval = Convert.ToBoolean(specialOrderQuantityReapproval);
							}
							object specialOrderExpireDate = sqlDataReader["SpecialOrderExpireDate"];
							if (specialOrderExpireDate != DBNull.Value)
							{
								oQD.SpecialOrderExpireDate = Convert.ToDateTime(specialOrderExpireDate);
							}
							object parentClientID = sqlDataReader["ParentClientID"];
							if (parentClientID != DBNull.Value)
							{
								oQD.ParentClientID = (Guid)parentClientID;
							}
							object newQuoteQuestionValues = sqlDataReader["NewQuoteQuestionValues"];
							if (newQuoteQuestionValues != DBNull.Value)
							{
								// The raw bytes are kept as read, and nothing here decompresses or
								// deserializes them.
								oQD.NewQuoteQuestionValuesNative = (byte[])newQuoteQuestionValues;
							}
							object token = sqlDataReader["Token"];
							if (token != DBNull.Value)
							{
								// Token requires a character column for the (string) cast.
								oQD.Token = (string)token;
							}
							object restockPct = sqlDataReader["RestockPct"];
							if (restockPct != DBNull.Value)
							{
								oQD.RestockPct = Convert.ToDouble(restockPct);
							}
							object creditRGA = sqlDataReader["CreditRGA"];
							if (creditRGA != DBNull.Value)
							{
								// CreditRGA, CreditMemoNumber and CreditComments all use ToString,
								// so any column type is accepted.
								oQD.CreditRGA = creditRGA.ToString();
							}
							object creditInternal = sqlDataReader["CreditInternal"];
							if (creditInternal != DBNull.Value)
							{
								oQD.CreditInternal = Convert.ToBoolean(creditInternal);
							}
							object creditPriorYear = sqlDataReader["CreditPriorYear"];
							if (creditPriorYear != DBNull.Value)
							{
								oQD.CreditPriorYear = Convert.ToBoolean(creditPriorYear);
							}
							object creditMemoNumber = sqlDataReader["CreditMemoNumber"];
							if (creditMemoNumber != DBNull.Value)
							{
								oQD.CreditMemoNumber = creditMemoNumber.ToString();
							}
							object creditComments = sqlDataReader["CreditComments"];
							if (creditComments != DBNull.Value)
							{
								oQD.CreditComments = creditComments.ToString();
							}
							object creditCashDiscountPct = sqlDataReader["CreditCashDiscountPct"];
							if (creditCashDiscountPct != DBNull.Value)
							{
								oQD.CreditCashDiscountPct = Convert.ToDouble(creditCashDiscountPct);
							}
							object invoiceID = sqlDataReader["InvoiceID"];
							if (invoiceID != DBNull.Value)
							{
								// InvoiceID keeps the text form of the column. A uniqueidentifier
								// column would be stored as its GUID string.
								oQD.InvoiceID = invoiceID.ToString();
							}
							object isInvoiced = sqlDataReader["IsInvoiced"];
							if (isInvoiced != DBNull.Value)
							{
								// Convert.ToBoolean on a string accepts only "True" or "False", in
								// any case. A bit column's ToString gives one of those. A numeric
								// column would give "1" or "0" and throw FormatException.
								oQD.IsInvoiced = Convert.ToBoolean(isInvoiced.ToString());
							}
							object creditDiffAmt1 = sqlDataReader["CreditDiffAmt1"];
							if (creditDiffAmt1 != DBNull.Value)
							{
								oQD.CreditDiffAmt1 = Convert.ToDouble(creditDiffAmt1);
							}
							object creditDiffAmt2 = sqlDataReader["CreditDiffAmt2"];
							if (creditDiffAmt2 != DBNull.Value)
							{
								oQD.CreditDiffAmt2 = Convert.ToDouble(creditDiffAmt2);
							}
							object creditDiffAmt3 = sqlDataReader["CreditDiffAmt3"];
							if (creditDiffAmt3 != DBNull.Value)
							{
								oQD.CreditDiffAmt3 = Convert.ToDouble(creditDiffAmt3);
							}
							object specialOrderEngineerOnOrder = sqlDataReader["SpecialOrderEngineerOnOrder"];
							if (specialOrderEngineerOnOrder != DBNull.Value)
							{
								oQD.SpecialOrderEngineerOnOrder = Convert.ToBoolean(specialOrderEngineerOnOrder);
							}
							object specialOrderAssignedToUserID = sqlDataReader["SpecialOrderAssignedToUserID"];
							if (specialOrderAssignedToUserID != DBNull.Value)
							{
								// SpecialOrderAssignedToUserID and SpecialOrderOwnerUserID need
								// uniqueidentifier columns for the Guid unboxing.
								oQD.SpecialOrderAssignedToUserID = (Guid)specialOrderAssignedToUserID;
							}
							object engineeringDate = sqlDataReader["EngineeringDate"];
							if (engineeringDate != DBNull.Value)
							{
								oQD.EngineeringDate = Convert.ToDateTime(engineeringDate);
							}
							object specialOrderOwnerUserID = sqlDataReader["SpecialOrderOwnerUserID"];
							if (specialOrderOwnerUserID != DBNull.Value)
							{
								oQD.SpecialOrderOwnerUserID = (Guid)specialOrderOwnerUserID;
							}
							object firstSentToEngineeringDate = sqlDataReader["FirstSentToEngineeringDate"];
							if (firstSentToEngineeringDate != DBNull.Value)
							{
								oQD.FirstSentToEngineeringDate = Convert.ToDateTime(firstSentToEngineeringDate);
							}
							object orderDateTime = sqlDataReader["OrderDateTime"];
							if (orderDateTime != DBNull.Value)
							{
								oQD.OrderDateTime = Convert.ToDateTime(orderDateTime);
							}
							object sourceQuoteID = sqlDataReader["SourceQuoteID"];
							if (sourceQuoteID != DBNull.Value)
							{
								oQD.SourceQuoteID = (Guid)sourceQuoteID;
							}
							object siteMeasurementDate = sqlDataReader["SiteMeasurementDate"];
							if (siteMeasurementDate != DBNull.Value)
							{
								oQD.SiteMeasurementDate = Convert.ToDateTime(siteMeasurementDate);
							}
							object siteMeasurementStatus = sqlDataReader["SiteMeasurementStatus"];
							if (siteMeasurementStatus != DBNull.Value)
							{
								oQD.SiteMeasurementStatus = (SiteMeasurementStatuses)Convert.ToInt32(siteMeasurementStatus);
							}
							object clientIntegrationID = sqlDataReader["ClientIntegrationID"];
							if (clientIntegrationID != DBNull.Value)
							{
								// ClientIntegrationID and ClientIntegrationID2 take the column's
								// text form, as IntegrationID does.
								oQD.ClientIntegrationID = clientIntegrationID.ToString();
							}
							object clientIntegrationID2 = sqlDataReader["ClientIntegrationID2"];
							if (clientIntegrationID2 != DBNull.Value)
							{
								oQD.ClientIntegrationID2 = clientIntegrationID2.ToString();
							}
							// Column lookup by name falls back to a case-insensitive match.
							// Field1, Field2 and Field3 therefore read the same columns as field1
							// to field3 in the loop above, and that text goes into Lot, Block and
							// Model as well.
							object field1 = sqlDataReader["Field1"];
							if (field1 != DBNull.Value)
							{
								// Lot, Block and Model store the same text as ExtraFields[0], [1]
								// and [2], but here a NULL leaves the property unchanged, while
								// ExtraFields gets an empty string.
								oQD.Lot = field1.ToString();
							}
							object field2 = sqlDataReader["Field2"];
							if (field2 != DBNull.Value)
							{
								oQD.Block = field2.ToString();
							}
							object field3 = sqlDataReader["Field3"];
							if (field3 != DBNull.Value)
							{
								oQD.Model = field3.ToString();
							}
							object quoteVerificationStatus = sqlDataReader["QuoteVerificationStatus"];
							if (quoteVerificationStatus != DBNull.Value)
							{
								// QuoteVerificationStatus uses Convert.ToInt32, so tinyint,
								// smallint and int columns all work.
								oQD.QuoteVerificationStatus = (QuoteVerificationStatuses)Convert.ToInt32(quoteVerificationStatus);
							}
							object quoteVerificationCompletedUserID = sqlDataReader["QuoteVerificationCompletedUserID"];
							if (quoteVerificationCompletedUserID != DBNull.Value)
							{
								oQD.QuoteVerificationCompletedUserID = (Guid)quoteVerificationCompletedUserID;
							}
							object quoteVerificationStatusModifiedUserID = sqlDataReader["QuoteVerificationStatusModifiedUserID"];
							if (quoteVerificationStatusModifiedUserID != DBNull.Value)
							{
								oQD.QuoteVerificationStatusModifiedUserID = (Guid)quoteVerificationStatusModifiedUserID;
							}
							object forceQuoteVerification = sqlDataReader["ForceQuoteVerification"];
							if (forceQuoteVerification != DBNull.Value)
							{
								// Any nonzero byte gives true. Going through Convert.ToByte means
								// a value outside 0..255 throws OverflowException instead of
								// reading as true.
								oQD.ForceQuoteVerification = Convert.ToBoolean(Convert.ToByte(forceQuoteVerification));
							}
							object constructionType = sqlDataReader["ConstructionType"];
							if (constructionType != DBNull.Value)
							{
								// The column and property names differ here: ConstructionType goes
								// into BusinessSegment and ConstructionSubType into OrderType.
								oQD.BusinessSegment = Convert.ToInt32(constructionType);
							}
							object constructionSubType = sqlDataReader["ConstructionSubType"];
							if (constructionSubType != DBNull.Value)
							{
								// ConstructionSubType lands in OrderType as a plain int, not an
								// enum.
								oQD.OrderType = Convert.ToInt32(constructionSubType);
							}
							object currencyID = sqlDataReader["CurrencyID"];
							if (currencyID != DBNull.Value)
							{
								oQD.CurrencyID = Convert.ToInt32(currencyID);
							}
							object totalSurtax = sqlDataReader["TotalSurtax"];
							if (totalSurtax != DBNull.Value)
							{
								// TotalSurtax and DevFundEst are kept as decimal, unlike the other
								// totals, which are converted to double.
								oQD.TotalSurtaxAmt = Convert.ToDecimal(totalSurtax);
							}
							object workflowQueueStatus = sqlDataReader["WorkflowQueueStatus"];
							if (workflowQueueStatus != DBNull.Value)
							{
								// The WorkflowQueueStatus column is kept as the plain int
								// WorkflowQueueQuoteStatus.
								oQD.WorkflowQueueQuoteStatus = Convert.ToInt32(workflowQueueStatus);
							}
							object workflowQueueLastChangedDate = sqlDataReader["WorkflowQueueLastChangedDate"];
							if (workflowQueueLastChangedDate != DBNull.Value)
							{
								oQD.WorkflowQueueLastChangedDate = Convert.ToDateTime(workflowQueueLastChangedDate);
							}
							object serviceType = sqlDataReader["ServiceType"];
							if (serviceType != DBNull.Value)
							{
								// ServiceType is widened with Convert.ToInt32 before the enum
								// cast, so tinyint and smallint columns work too.
								oQD.ServiceType = (ServiceTypes)Convert.ToInt32(serviceType);
							}
							object pKCustomSetupChargeRemoved = sqlDataReader["PKCustomSetupChargeRemoved"];
							if (pKCustomSetupChargeRemoved != DBNull.Value)
							{
								oQD.PKCustomSetupChargeRemoved = Convert.ToBoolean(pKCustomSetupChargeRemoved);
							}
							object allLinesPastLRD = sqlDataReader["AllLinesPastLRD"];
							if (allLinesPastLRD != DBNull.Value)
							{
								oQD.AllLinesPastLRD = Convert.ToBoolean(allLinesPastLRD);
							}
							object templateInfo = sqlDataReader["TemplateInfo"];
							if (templateInfo != DBNull.Value)
							{
								// TemplateInfo is loaded in place rather than replaced, so it must
								// already exist on oQD. The column is read as text, not as
								// compressed bytes.
								oQD.TemplateInfo.LoadSerialization(templateInfo.ToString());
							}
							object retentionBillDate = sqlDataReader["RetentionBillDate"];
							if (retentionBillDate != DBNull.Value)
							{
								oQD.RetentionBillDate = Convert.ToDateTime(retentionBillDate);
							}
							object shippingBranchID = sqlDataReader["ShippingBranchID"];
							if (shippingBranchID != DBNull.Value)
							{
								oQD.ShippingBranchID = (Guid)shippingBranchID;
							}
							object totalDealerPrice = sqlDataReader["TotalDealerPrice"];
							if (totalDealerPrice != DBNull.Value)
							{
								oQD.TotalDealerPrice = Convert.ToDouble(totalDealerPrice);
							}
							object totalTwoStepPrice = sqlDataReader["TotalTwoStepPrice"];
							if (totalTwoStepPrice != DBNull.Value)
							{
								oQD.TotalTwoStepPrice = Convert.ToDouble(totalTwoStepPrice);
							}
							object totalCustomerPrice = sqlDataReader["TotalCustomerPrice"];
							if (totalCustomerPrice != DBNull.Value)
							{
								oQD.TotalCustomerPrice = Convert.ToDouble(totalCustomerPrice);
							}
							object originalTotalCustomerPrice = sqlDataReader["OriginalTotalCustomerPrice"];
							if (originalTotalCustomerPrice != DBNull.Value)
							{
								// OriginalTotalCustomerPrice is read alongside TotalCustomerPrice
								// from the same row, so both reflect the stored values at load
								// time.
								oQD.OriginalTotalCustomerPrice = Convert.ToDouble(originalTotalCustomerPrice);
							}
							object shipDateLocked = sqlDataReader["ShipDateLocked"];
							if (shipDateLocked != DBNull.Value)
							{
								oQD.ShipDateLocked = Convert.ToBoolean(shipDateLocked);
							}
							object extendedInstallWarranty = sqlDataReader["ExtendedInstallWarranty"];
							if (extendedInstallWarranty != DBNull.Value)
							{
								oQD.ExtendedInstallWarranty = Convert.ToBoolean(extendedInstallWarranty);
							}
							object devFundStatus = sqlDataReader["DevFundStatus"];
							if (devFundStatus != DBNull.Value)
							{
								oQD.DevFundStatus = (DevFundStatuses)Convert.ToInt32(devFundStatus);
							}
							object devFundDate = sqlDataReader["DevFundDate"];
							if (devFundDate != DBNull.Value)
							{
								// DevFundDate uses a direct (DateTime) cast, unlike
								// RetentionBillDate, which uses Convert.ToDateTime.
								oQD.DevFundDate = (DateTime)devFundDate;
							}
							object devFundEst = sqlDataReader["DevFundEst"];
							if (devFundEst != DBNull.Value)
							{
								oQD.DevFundEst = Convert.ToDecimal(devFundEst);
							}
							object quoteShell = sqlDataReader["QuoteShell"];
							if (quoteShell != DBNull.Value)
							{
								oQD.QuoteShell = Convert.ToBoolean(quoteShell);
							}
							object numberOfTimesOrdered = sqlDataReader["NumberOfTimesOrdered"];
							if (numberOfTimesOrdered != DBNull.Value)
							{
								oQD.NumberOfTimesOrdered = Convert.ToInt32(numberOfTimesOrdered);
							}
							object webContainerType = sqlDataReader["WebContainerType"];
							if (webContainerType != DBNull.Value)
							{
								// WebContainerType goes through Convert.ToInt32 before the enum
								// cast.
								oQD.WebContainerType = (WebContainerType)Convert.ToInt32(webContainerType);
							}
							object orderBy = sqlDataReader["OrderBy"];
							if (orderBy != DBNull.Value)
							{
								// OrderBy needs a uniqueidentifier column. A NULL keeps the
								// earlier value on oQD.
								oQD.OrderBy = (Guid)orderBy;
							}
							// Set only after every column of the row has been read without an
							// exception.
							flag = true;
						}
					}
				}
				// These loaders reuse the same connection, so they must run after the reader's
				// using block has closed it. A SqlConnection without MARS allows only one open
				// reader at a time. They also run when LoadQuoteV2 returned no rows, in which case
				// flag is still false.
				this.LoadQuotes2Fields(oQD, sqlConnection);
				// ParentQuotes, ChildQuotes and the other related members are replaced by whatever
				// each loader returns, not merged with what oQD held.
				oQD.ParentQuotes = this.LoadParentQuotes(oQD.QuotationID, sqlConnection);
				// The second argument is passed as null, and only the quote ID and the connection
				// are supplied.
				oQD.ChildQuotes = this.LoadChildQuotes(oQD.QuotationID, null, sqlConnection);
				// The setup charges, shipping address, billing address, warranty and accessory
				// loaders each take the same quote ID and the same open connection, one after
				// another.
				oQD.SetupCharges = this.LoadSetupCharges(oQD.QuotationID, sqlConnection);
				oQD.quoteShippingInfo = this.LoadQuoteShippingAddress(oQD.QuotationID, sqlConnection);
				oQD.QuoteBillingInfo = this.LoadQuoteBillingAddress(oQD.QuotationID, sqlConnection);
				oQD.WarrantyInfo = this.LoadWarrantyInfo(oQD.QuotationID, sqlConnection);
				oQD.ManagedAccessories = this.LoadManagedAccessories(oQD.QuotationID, sqlConnection);
				// The line PK attributes are the last collection loaded by quote ID before the
				// price book and two-step checks.
				oQD.LinePKAttributes = this.LoadQuoteTotalLinePKAttributes(oQD.QuotationID, sqlConnection);
				// A PriceBook of 0 means no price book, so the backend-name lookup is skipped. A
				// NULL PriceBookID leaves whatever PriceBook oQD already had.
				if (oQD.PriceBook != 0)
				{
					// Only BackendName is copied from the returned price book object, and the
					// object itself is not kept on oQD.
					oQD.PriceBookBackendName = this.GetPriceBookObjectWithConnection(oQD.PriceBook, sqlConnection).BackendName;
				}
				// Guid.Empty means no two-step company. The markup type and discounts are fetched
				// only for a real ID.
				if (oQD.TwoStepCompanyID != Guid.Empty)
				{
					// The cast to DbConnection is an upcast from SqlConnection and succeeds. Both
					// two-step calls use the same ID and connection.
					oQD.TwoStepCompanyMarkupPriceType = this.GetTwoStepCompanyMarkupPriceType(oQD.TwoStepCompanyID, (DbConnection)sqlConnection);
					oQD.TwoStepCompanyDiscounts = this.GetTwoStepCompanyDiscounts(oQD.TwoStepCompanyID, (DbConnection)sqlConnection);
				}
				// Ship date exclusions and associated product groups are loaded for every quote,
				// with no condition.
				oQD.ShipDateExclusions = this.GetShipDateExclusionsForQuote(oQD.QuotationID, sqlConnection);
				oQD.AssociatedProductGroups = this.GetAssociatedProductGroups(oQD.QuotationID, sqlConnection);
				// Promotional customer prices are loaded only when configuration is present and
				// the option is on. They are priced as of DateTime.Today, which is local midnight.
				if (this.AppConfig != null && this.AppConfig.ShowPromotionalCustomerPricing)
				{
					// ClientID here is the value left by the header read, or the earlier value if
					// the column was NULL. The last argument is passed as null.
					oQD.CustomerPriceItems = this.GetQuoteCustomerPriceItems(oQD.ClientID, oQD.QuotationID, sqlConnection, DateTime.Today, null);
				}
			}
			finally
			{
				// The connection is always assigned before try, so this check always passes.
				// Disposing closes the connection whether the load succeeded or threw.
				if (sqlConnection != null)
				{
					((IDisposable)sqlConnection).Dispose();
				}
			}
			// This line is reached only when no exception was thrown. A false result can come with
			// collections already refilled by the loaders.
			return flag;
		}
	}
}
