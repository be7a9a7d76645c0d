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
			bool flag = false;
			// The list is shared across all rows read, so with more than one row ExtraFields holds
			// 10 entries per row.
			ArrayList arrayList = new ArrayList();
			SqlConnection sqlConnection = new SqlConnection();
			try
			{
				// sDataBaseLocation holds the connection string, and CommandTimeOut below applies
				// to LoadQuoteV2 only.
				sqlConnection.ConnectionString = this.sDataBaseLocation;
				sqlConnection.Open();
				using (SqlCommand sqlCommand = new SqlCommand("LoadQuoteV2", sqlConnection))
				{
					sqlCommand.CommandTimeout = CommandTimeOut;
					sqlCommand.CommandType = CommandType.StoredProcedure;
					SqlParameter value = new SqlParameter("@QuoteID", oQD.QuotationID);
					sqlCommand.Parameters.Add(value);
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
							PersonalInfoTag pt = default(PersonalInfoTag);
							// UserID has no DBNull check. A NULL UserID makes this unboxing cast
							// throw InvalidCastException. PersonalInfoTag is a struct, so it is
							// filled first and then assigned whole; only gUserID is set on it.
							pt.gUserID = (Guid)sqlDataReader["UserID"];
							clsQuotation clsQuotation = oQD;
							PersonalInfoTag pt2 = pt;
							clsQuotation.PIT = pt2;
							object obj = sqlDataReader["ErrorStatus"];
							if (obj != DBNull.Value)
							{
								// Unboxing with (int) needs the column to come back as a SQL int
								// exactly. A smallint or tinyint here throws InvalidCastException.
								// The same rule holds for every (int), (byte), (Guid) and
								// (DateTime) cast on a reader value below.
								oQD.QuoteError = (QuoteErrors)((int)obj);
							}
							object obj2 = sqlDataReader["ErrorStatusMessage"];
							if (obj2 != DBNull.Value)
							{
								oQD.QuoteErrorMessage = (string)obj2;
							}
							object obj3 = sqlDataReader["IsAlternateQuote"];
							if (obj3 != DBNull.Value)
							{
								oQD.IsAlternateQuote = Convert.ToBoolean(obj3);
							}
							object obj4 = sqlDataReader["ClientTaxCodeID"];
							if (obj4 != DBNull.Value)
							{
								oQD.ClientTaxCodeID = (int)obj4;
							}
							object obj5 = sqlDataReader["TeamMember"];
							if (obj5 != DBNull.Value)
							{
								oQD.TeamMember = (string)obj5;
							}
							object obj6 = sqlDataReader["TabletQuoteType"];
							if (obj6 != DBNull.Value)
							{
								// Convert.ToInt16 accepts any integer column type that fits in a
								// short, which the direct unboxing casts elsewhere do not.
								oQD.TouchQuote.QuoteType = (TabletQuoteType)((int)Convert.ToInt16(obj6));
							}
							object obj7 = sqlDataReader["FollowupDate"];
							if (obj7 != DBNull.Value)
							{
								oQD.TouchQuote.FollowupDate = (DateTime?)obj7;
							}
							object obj8 = sqlDataReader["IntegrationNotes"];
							if (obj8 != DBNull.Value)
							{
								oQD.TouchQuote.Notes = (string)obj8;
							}
							object obj9 = sqlDataReader["YearBuilt"];
							if (obj9 != DBNull.Value)
							{
								oQD.TouchQuote.YearBuilt = (DateTime?)obj9;
							}
							object obj10 = sqlDataReader["IntegrationSpecialConsiderations"];
							if (obj10 != DBNull.Value)
							{
								oQD.TouchQuote.SpecialConsiderations = (string)obj10;
							}
							object obj11 = sqlDataReader["SecondMeasureStatus"];
							if (obj11 != DBNull.Value)
							{
								oQD.TouchQuote.SecondMeasureStatus = (SecondMeasureStatus)((int)Convert.ToInt16(obj11));
							}
							object obj12 = sqlDataReader["SecondMeasureCompleteDate"];
							if (obj12 != DBNull.Value)
							{
								oQD.TouchQuote.SecondMeasureCompleteDate = (DateTime?)obj12;
							}
							object obj13 = sqlDataReader["EventID"];
							if (obj13 != DBNull.Value)
							{
								oQD.EventID = (int)obj13;
							}
							object obj14 = sqlDataReader["CustomerPaymentTermsID"];
							if (obj14 != DBNull.Value)
							{
								oQD.CustomerPaymentTermsID = (int)obj14;
							}
							object obj15 = sqlDataReader["FlagStatus"];
							if (obj15 != DBNull.Value)
							{
								oQD.QuoteFlag = (QuoteFlags)((int)obj15);
							}
							object obj16 = sqlDataReader["FlagMessageComp"];
							if (obj16 != DBNull.Value)
							{
								oQD.QuoteFlagMessage = Zip.UnZipData((byte[])obj16);
							}
							object obj17 = sqlDataReader["rushtiny"];
							if (obj17 != DBNull.Value)
							{
								oQD.Rush = Convert.ToBoolean(obj17);
							}
							object obj18 = sqlDataReader["Hold"];
							if (obj18 != DBNull.Value)
							{
								oQD.Hold = Convert.ToBoolean(obj18);
							}
							object obj19 = sqlDataReader["Note"];
							if (obj19 != DBNull.Value)
							{
								oQD.Notes = Zip.UnZipData((byte[])obj19);
							}
							object obj20 = sqlDataReader["ProjectOwnerComp"];
							if (obj20 != DBNull.Value)
							{
								// ProjectOwner is replaced with a new object only when the column
								// has data. Otherwise any existing ProjectOwner on oQD is kept.
								oQD.ProjectOwner = new ClientsStruct();
								oQD.ProjectOwner.LoadSerialization(Zip.UnZipData((byte[])obj20));
							}
							object obj21 = sqlDataReader["CanceledTiny"];
							if (obj21 != DBNull.Value)
							{
								// PreviousCancelledStatus starts equal to the loaded status. Both
								// are left unchanged when the column is NULL.
								oQD.Cancled = (CanceledStatus)Convert.ToInt32(obj21);
								oQD.PreviousCancelledStatus = oQD.Cancled;
							}
							object obj22 = sqlDataReader["SkipCreditHoldTiny"];
							if (obj22 != DBNull.Value)
							{
								oQD.SkipCreditHold = Convert.ToBoolean(obj22);
							}
							object obj23 = sqlDataReader["LastServerUpdate"];
							if (obj23 != DBNull.Value)
							{
								oQD.LastServerUpdate = (DateTime)obj23;
							}
							object obj24 = sqlDataReader["MarkupType"];
							if (obj24 != DBNull.Value)
							{
								// Unboxing straight to the enum works only when the column's boxed
								// type matches the enum's underlying type. QuoteType, ChildType
								// and QuoteLocation follow the same rule.
								oQD.MarkupType = (MarkupTypes)obj24;
							}
							object obj25 = sqlDataReader["ReadOnly"];
							if (obj25 != DBNull.Value)
							{
								oQD.ReadOnly = Convert.ToBoolean(obj25);
							}
							object obj26 = sqlDataReader["QuoteType"];
							if (obj26 != DBNull.Value)
							{
								oQD.QuoteType = (QuoteTypes)obj26;
							}
							object obj27 = sqlDataReader["ChildType"];
							if (obj27 != DBNull.Value)
							{
								oQD.ChildType = (ChildQuoteTypes)obj27;
							}
							object obj28 = sqlDataReader["Custom1Tiny"];
							if (obj28 != DBNull.Value)
							{
								oQD.Custom1Tiny = (byte)obj28;
							}
							object obj29 = sqlDataReader["Custom2Tiny"];
							if (obj29 != DBNull.Value)
							{
								oQD.Custom2Tiny = (byte)obj29;
							}
							object obj30 = sqlDataReader["Custom3Tiny"];
							if (obj30 != DBNull.Value)
							{
								oQD.Custom3Tiny = (byte)obj30;
							}
							object obj31 = sqlDataReader["Custom4Tiny"];
							if (obj31 != DBNull.Value)
							{
								oQD.Custom4Tiny = (byte)obj31;
							}
							object obj32 = sqlDataReader["Custom5Tiny"];
							if (obj32 != DBNull.Value)
							{
								oQD.Custom5Tiny = (byte)obj32;
							}
							object obj33 = sqlDataReader["Custom6Tiny"];
							if (obj33 != DBNull.Value)
							{
								oQD.Custom6Tiny = (byte)obj33;
							}
							object obj34 = sqlDataReader["TwoStepCompanyID"];
							if (obj34 != DBNull.Value)
							{
								oQD.TwoStepCompanyID = (Guid)obj34;
							}
							object obj35 = sqlDataReader["ShippingMethodID"];
							if (obj35 != DBNull.Value)
							{
								oQD.ShippingMethodID = (Guid)obj35;
							}
							object obj36 = sqlDataReader["PayTermsCode"];
							if (obj36 != DBNull.Value)
							{
								oQD.PayTermsCode = (string)obj36;
							}
							object obj37 = sqlDataReader["SalesRepCode"];
							if (obj37 != DBNull.Value)
							{
								oQD.SalesRepCode = (string)obj37;
							}
							object obj38 = sqlDataReader["FOB"];
							if (obj38 != DBNull.Value)
							{
								oQD.FOB = (FOB)((int)obj38);
							}
							object obj39 = sqlDataReader["DepositRequiredTiny"];
							if (obj39 != DBNull.Value)
							{
								oQD.DepositRequired = Convert.ToBoolean(obj39);
							}
							object obj40 = sqlDataReader["DepositReceivedTiny"];
							if (obj40 != DBNull.Value)
							{
								oQD.DepositReceived = Convert.ToBoolean(obj40);
							}
							object obj41 = sqlDataReader["PreferencesComp"];
							if (obj41 != DBNull.Value)
							{
								oQD.Preferences = Zip.UnZipData((byte[])obj41);
							}
							object obj42 = sqlDataReader["OrderAcknowledgementDate"];
							if (obj42 != DBNull.Value)
							{
								oQD.OrderAcknowledgementDate = (DateTime)obj42;
							}
							object obj43 = sqlDataReader["SendOrderAcknowledgementTiny"];
							if (obj43 != DBNull.Value)
							{
								oQD.SendOrderAcknowledgement = Convert.ToBoolean(obj43);
							}
							object obj44 = sqlDataReader["OrderAcknowledgementType"];
							if (obj44 != DBNull.Value)
							{
								oQD.OrderAcknowledgementType = (OrderAcknowledgementTypes)((int)obj44);
							}
							object obj45 = sqlDataReader["ClientID"];
							if (obj45 != DBNull.Value)
							{
								oQD.ClientID = (Guid)obj45;
							}
							object obj46 = sqlDataReader["QuoteNumber"];
							if (obj46 != DBNull.Value)
							{
								oQD.UserQuoteNumber = (string)obj46;
							}
							object obj47 = sqlDataReader["ProjectName"];
							if (obj47 != DBNull.Value)
							{
								oQD.ProjectName = (string)obj47;
							}
							object obj48 = sqlDataReader["ProjectID"];
							if (obj48 != DBNull.Value)
							{
								// Convert.ToInt32 accepts any numeric column type here, but it
								// throws OverflowException for values outside the int range.
								oQD.ProjectID = Convert.ToInt32(obj48);
							}
							object obj49 = sqlDataReader["QuoteName"];
							if (obj49 != DBNull.Value)
							{
								oQD.QuotationName = (string)obj49;
							}
							object obj50 = sqlDataReader["TotalSalesTax"];
							if (obj50 != DBNull.Value)
							{
								// The column must be decimal or money for this unboxing.
								// Converting decimal to double can drop digits beyond about 15
								// significant figures.
								oQD.TotalSalesTax = (double)((decimal)obj50);
							}
							object obj51 = sqlDataReader["TotalFreightCharges"];
							if (obj51 != DBNull.Value)
							{
								oQD.TotalFreightCharges = (double)((decimal)obj51);
							}
							object obj52 = sqlDataReader["HasNoManufacturerLines"];
							if (obj52 != DBNull.Value)
							{
								oQD.HasNoManufacturerLines = Convert.ToBoolean(obj52);
							}
							object obj53 = sqlDataReader["QuoteHeaderComp"];
							if (obj53 != DBNull.Value)
							{
								oQD.QuoteHeader.QuoteHeaderXML = Zip.UnZipData((byte[])obj53);
							}
							object obj54 = sqlDataReader["CreationDate"];
							if (obj54 != DBNull.Value)
							{
								oQD.CreationDate = (DateTime)obj54;
							}
							object obj55 = sqlDataReader["OrderDate"];
							if (obj55 != DBNull.Value)
							{
								oQD.OrderDate = (DateTime)obj55;
							}
							obj55 = sqlDataReader["FirstOrderDate"];
							if (obj55 != DBNull.Value)
							{
								oQD.FirstOrderDate = (DateTime)obj55;
							}
							object obj56 = sqlDataReader["POStatus"];
							if (obj56 != DBNull.Value)
							{
								oQD.POStatusCode = (int)obj56;
							}
							object obj57 = sqlDataReader["QuoteHeaderFieldsChangedTiny"];
							if (obj57 != DBNull.Value)
							{
								oQD.QuoteHeaderFieldsChanged = Convert.ToBoolean(obj57);
							}
							object obj58 = sqlDataReader["DateRequestedSmall"];
							// A stored value of exactly 1900-01-01 12:00:00 means no date was
							// requested and becomes DateTime.MinValue. Any other time on that day
							// is kept, so 1900-01-01 08:00:00 stays as read.
							if (obj58 != DBNull.Value)
							{
								DateTime d = new DateTime(1900, 1, 1, 12, 0, 0, 0);
								oQD.DateRequested = (DateTime)obj58;
								if (oQD.DateRequested == d)
								{
									oQD.DateRequested = DateTime.MinValue;
								}
							}
							object obj59 = sqlDataReader["ShipDateSmall"];
							if (obj59 != DBNull.Value)
							{
								// Unlike most fields, a NULL ship date is written as
								// DateTime.MinValue rather than leaving the previous value.
								oQD.ShipDate = (DateTime)obj59;
							}
							else
							{
								oQD.ShipDate = DateTime.MinValue;
							}
							object obj60 = sqlDataReader["ShippingZoneID"];
							if (obj60 != DBNull.Value)
							{
								oQD.ShippingZoneID = (Guid)obj60;
							}
							object obj61 = sqlDataReader["DropNumber"];
							if (obj61 != DBNull.Value)
							{
								oQD.DropNumber = (string)obj61;
							}
							object obj62 = sqlDataReader["LoadDateSmall"];
							if (obj62 != DBNull.Value)
							{
								oQD.LoadDate = (DateTime)obj62;
							}
							object obj63 = sqlDataReader["CompletionDateSmall"];
							if (obj63 != DBNull.Value)
							{
								oQD.CompletionDate = (DateTime)obj63;
							}
							object obj64 = sqlDataReader["CertificationComp"];
							if (obj64 != DBNull.Value)
							{
								oQD.XMLCertificate = Zip.UnZipData((byte[])obj64);
							}
							object obj65 = sqlDataReader["OrderAckComp"];
							if (obj65 != DBNull.Value)
							{
								oQD.XMLAcknowledgement = Zip.UnZipData((byte[])obj65);
							}
							object obj66 = sqlDataReader["AdditionalFieldsComp"];
							if (obj66 != DBNull.Value)
							{
								oQD.AdditionalFields = Zip.UnZipData((byte[])obj66);
							}
							object obj67 = sqlDataReader["ContactComp"];
							if (obj67 != DBNull.Value)
							{
								// clientinfo is rebuilt from the stored serialization. When
								// ContactComp is NULL, the existing clientinfo is kept.
								oQD.clientinfo = new ClientsStruct();
								oQD.clientinfo.LoadSerialization(Zip.UnZipData((byte[])obj67));
							}
							object obj68 = sqlDataReader["ProjectOwnerComp"];
							if (obj68 != DBNull.Value)
							{
								oQD.ProjectOwner = new ClientsStruct();
								oQD.ProjectOwner.LoadSerialization(Zip.UnZipData((byte[])obj68));
							}
							object obj69 = sqlDataReader["PONumber"];
							if (obj69 != DBNull.Value)
							{
								oQD.PONumber = (string)obj69;
							}
							object obj70 = sqlDataReader["CPRNumber"];
							if (obj70 != DBNull.Value)
							{
								oQD.CPRNumber = (string)obj70;
							}
							object obj71 = sqlDataReader["CustomerDeliveryDate"];
							if (obj71 != DBNull.Value)
							{
								oQD.CustomerDeliveryDate = (DateTime)obj71;
							}
							object obj72 = sqlDataReader["DealerPONumber"];
							if (obj72 != DBNull.Value)
							{
								oQD.DealerPONumber = (string)obj72;
							}
							object obj73 = sqlDataReader["IntegrationID"];
							if (obj73 != DBNull.Value)
							{
								oQD.IntegrationID = Convert.ToString(obj73);
							}
							object obj74 = sqlDataReader["IntegrationID2"];
							if (obj74 != DBNull.Value)
							{
								oQD.IntegrationID2 = Convert.ToString(obj74);
							}
							object obj75 = sqlDataReader["IntegrationIDINT"];
							if (obj75 != DBNull.Value)
							{
								oQD.IntegrationIDINT = Convert.ToInt64(obj75);
							}
							object obj76 = sqlDataReader["IntegrationIDINT2"];
							if (obj76 != DBNull.Value)
							{
								oQD.IntegrationIDINT2 = Convert.ToInt64(obj76);
							}
							object obj77 = sqlDataReader["JobSiteID"];
							if (obj77 != DBNull.Value)
							{
								oQD.JobSiteID = (Guid)obj77;
							}
							object obj78 = sqlDataReader["TrackingNumber"];
							if (obj78 != DBNull.Value)
							{
								oQD.TrackingNumber = (string)obj78;
							}
							object obj79 = sqlDataReader["RevisionNumber"];
							if (obj79 != DBNull.Value)
							{
								oQD.RevisionNumber = Convert.ToInt32(obj79);
							}
							object obj80 = sqlDataReader["ChangeOrderNumber"];
							if (obj80 != DBNull.Value)
							{
								oQD.ChangeOrderNumber = Convert.ToInt32(obj80);
							}
							object obj81 = sqlDataReader["PromotionID"];
							if (obj81 != DBNull.Value)
							{
								oQD.PromotionID = Convert.ToInt32(obj81);
							}
							object obj82 = sqlDataReader["ExpirationDate"];
							if (obj82 != DBNull.Value)
							{
								oQD.ExpirationDate = Convert.ToDateTime(obj82);
							}
							object obj83 = sqlDataReader["TotalDealerSH"];
							if (obj83 != DBNull.Value)
							{
								oQD.TotalDealerSH = Convert.ToDouble(obj83);
							}
							object obj84 = sqlDataReader["TotalDealerH"];
							if (obj84 != DBNull.Value)
							{
								oQD.TotalDealerH = Convert.ToDouble(obj84);
							}
							object obj85 = sqlDataReader["TotalDealerMisc"];
							if (obj85 != DBNull.Value)
							{
								oQD.TotalDealerMisc = Convert.ToDouble(obj85);
							}
							object obj86 = sqlDataReader["TotalDealerTax"];
							if (obj86 != DBNull.Value)
							{
								oQD.TotalDealerTax1 = Convert.ToDouble(obj86);
							}
							object obj87 = sqlDataReader["TotalDealerTax2"];
							if (obj87 != DBNull.Value)
							{
								oQD.TotalDealerTax2 = Convert.ToDouble(obj87);
							}
							object obj88 = sqlDataReader["TotalDealerSHOverRide"];
							if (obj88 != DBNull.Value)
							{
								oQD.TotalDealerSHOverRide = Convert.ToBoolean(obj88);
							}
							object obj89 = sqlDataReader["TotalDealerMiscOverRide"];
							if (obj89 != DBNull.Value)
							{
								oQD.TotalDealerMiscOverRide = Convert.ToBoolean(obj89);
							}
							object obj90 = sqlDataReader["TotalDealerTaxOverRide"];
							if (obj90 != DBNull.Value)
							{
								oQD.TotalDealerTax1OverRide = Convert.ToBoolean(obj90);
							}
							object obj91 = sqlDataReader["TotalDealerHOverRide"];
							if (obj91 != DBNull.Value)
							{
								oQD.TotalDealerHOverRide = Convert.ToBoolean(obj91);
							}
							object obj92 = sqlDataReader["TotalDealerTax2OverRide"];
							if (obj92 != DBNull.Value)
							{
								oQD.TotalDealerTax2OverRide = Convert.ToBoolean(obj92);
							}
							// Reads field1 through field10, so each row adds exactly 10 entries. A
							// NULL column adds an empty string, which keeps the positions fixed:
							// ExtraFields[0] is always field1.
							for (int i = 1; i < 11; i++)
							{
								object obj93 = sqlDataReader["field" + i.ToString()];
								string item;
								if (obj93 != DBNull.Value)
								{
									item = (string)obj93;
								}
								else
								{
									item = "";
								}
								arrayList.Add(item);
							}
							oQD.ExtraFields = (string[])arrayList.ToArray(typeof(string));
							object obj94 = sqlDataReader["QuoteLocation"];
							if (obj94 != DBNull.Value)
							{
								oQD.Location = (QuoteLocations)obj94;
							}
							// status and preserverprocessingstatus have no DBNull check. Either
							// one being NULL throws, and both must unbox to QuoteStatus's
							// underlying type.
							oQD.Status = (QuoteStatus)sqlDataReader["status"];
							oQD.PreServerProcessingStatus = (QuoteStatus)sqlDataReader["preserverprocessingstatus"];
							object obj95 = sqlDataReader["ManufacturingStatus"];
							if (obj95 != DBNull.Value)
							{
								oQD.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(obj95);
							}
							object obj96 = sqlDataReader["EarliestLRD"];
							if (obj96 != DBNull.Value)
							{
								oQD.EarliestLastRevisionDateFromServer = (DateTime)obj96;
							}
							object obj97 = sqlDataReader["OpportunityComp"];
							if (obj97 != DBNull.Value)
							{
								oQD.Opportunity = new Opportunity();
								oQD.Opportunity.LoadSerialization(Zip.UnZipData((byte[])obj97));
								// The AccountStatus column is used only when the deserialized
								// opportunity has none, so a non-empty serialized value always
								// wins. It is never read when OpportunityComp is NULL.
								object obj98 = sqlDataReader["AccountStatus"];
								if (obj98 != DBNull.Value && (oQD.Opportunity.AccountStatus == null || oQD.Opportunity.AccountStatus.Length == 0))
								{
									oQD.Opportunity.AccountStatus = obj98.ToString();
								}
							}
							object obj99 = sqlDataReader["WindowStore"];
							if (obj99 != DBNull.Value)
							{
								// WindowStore is preset to -1 so that a value Convert.ToInt32
								// rejects is left as -1 rather than failing the load. For example,
								// a non-numeric string or a number outside the int range gives -1.
								oQD.WindowStore = -1;
								try
								{
									oQD.WindowStore = Convert.ToInt32(obj99);
								}
								catch
								{
								}
							}
							object obj100 = sqlDataReader["PrefinishSelected"];
							if (obj100 != DBNull.Value)
							{
								oQD.PrefinishSelected = Convert.ToBoolean(obj100);
							}
							object obj101 = sqlDataReader["PrefinishDefaulted"];
							if (obj101 != DBNull.Value)
							{
								oQD.PrefinishDefaulted = Convert.ToBoolean(obj101);
							}
							object obj102 = sqlDataReader["WasCertified"];
							if (obj102 != DBNull.Value)
							{
								oQD.WasCertified = (int)obj102;
							}
							else
							{
								// A NULL WasCertified is stored as 0 rather than keeping the
								// previous value.
								oQD.WasCertified = 0;
							}
							object obj103 = sqlDataReader["NextItemID"];
							if (obj103 != DBNull.Value)
							{
								oQD.NextItemID = (int)obj103;
							}
							object obj104 = sqlDataReader["NextChildNumber"];
							if (obj104 != DBNull.Value)
							{
								oQD.NextChildNumber = Convert.ToInt32(obj104);
							}
							object obj105 = sqlDataReader["AuthorizationNumber"];
							if (obj105 != DBNull.Value)
							{
								oQD.AuthorizationNumber = obj105.ToString();
							}
							object obj106 = sqlDataReader["QuoteHeaderExpandableField"];
							if (obj106 != DBNull.Value)
							{
								oQD.QuoteHeaderExpandableField = (int)obj106;
							}
							object obj107 = sqlDataReader["QuoteHeaderExpandableDateField"];
							if (obj107 != DBNull.Value)
							{
								// The date column is read back through its text form, so the value
								// depends on a culture round-trip rather than a direct cast.
								oQD.QuoteHeaderExpandableDateField = DateTime.Parse(obj107.ToString());
							}
							object obj108 = sqlDataReader["QuoteHeaderExpandableBitField"];
							if (obj108 != DBNull.Value)
							{
								oQD.QuoteHeaderExpandableBitField = Convert.ToBoolean(obj108);
							}
							object obj109 = sqlDataReader["PriceBookID"];
							if (obj109 != DBNull.Value)
							{
								oQD.PriceBook = (int)obj109;
							}
							object obj110 = sqlDataReader["QuoteTemplateID"];
							if (obj110 != DBNull.Value)
							{
								oQD.QuoteTemplateID = (int)obj110;
							}
							object obj111 = sqlDataReader["ShipHash"];
							if (obj111 != DBNull.Value)
							{
								oQD.ShipHash = obj111.ToString();
							}
							object obj112 = sqlDataReader["WasBooked"];
							if (obj112 != DBNull.Value)
							{
								oQD.WasBooked = Convert.ToBoolean(obj112);
							}
							object obj113 = sqlDataReader["Forecast"];
							if (obj113 != DBNull.Value)
							{
								oQD.Forecast = Convert.ToBoolean(obj113);
							}
							object obj114 = sqlDataReader["ContractDate"];
							if (obj114 != DBNull.Value)
							{
								oQD.ContractDate = (DateTime)obj114;
							}
							obj114 = sqlDataReader["BookDate"];
							if (obj114 != DBNull.Value)
							{
								oQD.BookDate = (DateTime)obj114;
							}
							object obj115 = sqlDataReader["PaymentDiscountPercent"];
							if (obj115 != DBNull.Value)
							{
								// Parsing the ToString of the value uses the current culture for
								// both the formatting and the parsing. A decimal 12.5 therefore
								// round-trips as 12.5 whatever the decimal separator is. The same
								// applies to the other double.Parse, float.Parse, int.Parse and
								// DateTime.Parse calls below.
								oQD.PaymentDiscountPercent = double.Parse(obj115.ToString());
							}
							object obj116 = sqlDataReader["PaymentDiscountAmount"];
							if (obj116 != DBNull.Value)
							{
								oQD.PaymentDiscountAmount = double.Parse(obj116.ToString());
							}
							object obj117 = sqlDataReader["TaxRatePercent"];
							if (obj117 != DBNull.Value)
							{
								oQD.TaxRatePercent = double.Parse(obj117.ToString());
							}
							object obj118 = sqlDataReader["TaxRateAmount"];
							if (obj118 != DBNull.Value)
							{
								oQD.TaxRateAmount = double.Parse(obj118.ToString());
							}
							object obj119 = sqlDataReader["Note"];
							if (obj119 != DBNull.Value)
							{
								oQD.Notes = Zip.UnZipData((byte[])obj119);
							}
							object obj120 = sqlDataReader["PrefinishSelected"];
							if (obj120 != DBNull.Value)
							{
								oQD.PrefinishSelected = Convert.ToBoolean(obj120);
							}
							object obj121 = sqlDataReader["PrefinishDefaulted"];
							if (obj121 != DBNull.Value)
							{
								oQD.PrefinishDefaulted = Convert.ToBoolean(obj121);
							}
							object obj122 = sqlDataReader["StartedAsPO"];
							if (obj122 != DBNull.Value)
							{
								oQD.StartedAsPO = Convert.ToBoolean(obj122);
							}
							object obj123 = sqlDataReader["POOrderRoutingID"];
							if (obj123 != DBNull.Value)
							{
								oQD.POOrderRoutingID = (int)obj123;
							}
							object obj124 = sqlDataReader["SpecialRoutingCharge"];
							if (obj124 != DBNull.Value)
							{
								oQD.SpecialRoutingCharge = Convert.ToDouble(obj124);
							}
							object obj125 = sqlDataReader["ShipFullOrder"];
							if (obj125 != DBNull.Value)
							{
								oQD.ShipFullOrder = Convert.ToBoolean(obj125);
							}
							object obj126 = sqlDataReader["PackedforExport"];
							if (obj126 != DBNull.Value)
							{
								oQD.PackedForExport = Convert.ToBoolean(obj126);
							}
							object obj127 = sqlDataReader["ClientDisclaimerID"];
							if (obj127 != DBNull.Value)
							{
								oQD.ClientDisclaimerID = (int)obj127;
							}
							object obj128 = sqlDataReader["PriceAdjustmentPct"];
							if (obj128 != DBNull.Value)
							{
								// The column is named as a percentage but is stored as the float
								// PriceAdjustmentFactor with no scaling. A stored 5 stays 5, not
								// 0.05.
								oQD.PriceAdjustmentFactor = float.Parse(obj128.ToString());
							}
							object obj129 = sqlDataReader["CustomerTaxCodeID"];
							if (obj129 != DBNull.Value)
							{
								oQD.CustomerTaxCodeID = int.Parse(obj129.ToString());
							}
							object obj130 = sqlDataReader["PriceProtectionDate"];
							if (obj130 != DBNull.Value)
							{
								oQD.PriceProtectionDate = DateTime.Parse(obj130.ToString());
							}
							object obj131 = sqlDataReader["PriceProtection"];
							if (obj131 != DBNull.Value)
							{
								oQD.PriceProtection = Convert.ToBoolean(obj131);
							}
							object obj132 = sqlDataReader["PriceProtectionStatus"];
							if (obj132 != DBNull.Value)
							{
								oQD.PriceProtectionStatus = (PriceProtectionStatuses)Convert.ToInt32(obj132);
							}
							object obj133 = sqlDataReader["SpecialOrderApproval"];
							if (obj133 != DBNull.Value)
							{
								oQD.SpecialOrderApproval = Convert.ToBoolean(obj133);
							}
							object obj134 = sqlDataReader["SpecialOrderApprovalNotes"];
							if (obj134 != DBNull.Value)
							{
								oQD.SpecialOrderApprovalNotes = Zip.UnZipData((byte[])obj134);
							}
							object obj135 = sqlDataReader["SpecialOrderAttachmentData"];
							if (obj135 != DBNull.Value)
							{
								oQD.SpecialOrderAttachmentData = (byte[])obj135;
							}
							object obj136 = sqlDataReader["SpecialOrderAttachmentFileName"];
							if (obj136 != DBNull.Value)
							{
								oQD.SpecialOrderAttachmentFileName = obj136.ToString();
							}
							object obj137 = sqlDataReader["SpecialOrderExtraFieldsXml"];
							if (obj137 != DBNull.Value)
							{
								oQD.SpecialOrderExtraFieldsXml = Zip.UnZipData((byte[])obj137);
							}
							object obj138 = sqlDataReader["SpecialOrderProcessComplete"];
							if (obj138 != DBNull.Value)
							{
								oQD.SpecialOrderProcessComplete = Convert.ToBoolean(obj138);
							}
							object obj139 = sqlDataReader["SpecialOrderQuote"];
							if (obj139 != DBNull.Value)
							{
								oQD.SpecialOrderQuote = Convert.ToBoolean(obj139);
							}
							object obj140 = sqlDataReader["SpecialOrderQuoteSoft"];
							if (obj140 != DBNull.Value)
							{
								oQD.SpecialOrderQuoteSoft = Convert.ToBoolean(obj140);
							}
							object obj141 = sqlDataReader["SpecialOrderStatusID"];
							if (obj141 != DBNull.Value)
							{
								oQD.SpecialOrderStatusID = int.Parse(obj141.ToString());
							}
							object obj142 = sqlDataReader["SpecialOrderUserRequestedReview"];
							if (obj142 != DBNull.Value)
							{
								oQD.SpecialOrderUserRequestedReview = Convert.ToBoolean(obj142);
							}
							object obj143 = sqlDataReader["SpecialOrderWorkStatus"];
							if (obj143 != DBNull.Value)
							{
								oQD.SpecialOrderWorkStatus = (SpecialOrderWorkStatuses)int.Parse(obj143.ToString());
							}
							object obj144 = sqlDataReader["SpecialOrderQuantityReapproval"];
							if (obj144 != DBNull.Value)
							{
								oQD.SpecialOrderQuantityReapproval = Convert.ToBoolean(obj144);
							}
							object obj145 = sqlDataReader["SpecialOrderExpireDate"];
							if (obj145 != DBNull.Value)
							{
								oQD.SpecialOrderExpireDate = Convert.ToDateTime(obj145);
							}
							object obj146 = sqlDataReader["ParentClientID"];
							if (obj146 != DBNull.Value)
							{
								oQD.ParentClientID = (Guid)obj146;
							}
							object obj147 = sqlDataReader["NewQuoteQuestionValues"];
							if (obj147 != DBNull.Value)
							{
								oQD.NewQuoteQuestionValuesNative = (byte[])obj147;
							}
							object obj148 = sqlDataReader["Token"];
							if (obj148 != DBNull.Value)
							{
								oQD.Token = (string)obj148;
							}
							object obj149 = sqlDataReader["RestockPct"];
							if (obj149 != DBNull.Value)
							{
								oQD.RestockPct = Convert.ToDouble(obj149);
							}
							object obj150 = sqlDataReader["CreditRGA"];
							if (obj150 != DBNull.Value)
							{
								oQD.CreditRGA = obj150.ToString();
							}
							object obj151 = sqlDataReader["CreditInternal"];
							if (obj151 != DBNull.Value)
							{
								oQD.CreditInternal = Convert.ToBoolean(obj151);
							}
							object obj152 = sqlDataReader["CreditPriorYear"];
							if (obj152 != DBNull.Value)
							{
								oQD.CreditPriorYear = Convert.ToBoolean(obj152);
							}
							object obj153 = sqlDataReader["CreditMemoNumber"];
							if (obj153 != DBNull.Value)
							{
								oQD.CreditMemoNumber = obj153.ToString();
							}
							object obj154 = sqlDataReader["CreditComments"];
							if (obj154 != DBNull.Value)
							{
								oQD.CreditComments = obj154.ToString();
							}
							object obj155 = sqlDataReader["CreditCashDiscountPct"];
							if (obj155 != DBNull.Value)
							{
								oQD.CreditCashDiscountPct = Convert.ToDouble(obj155);
							}
							object obj156 = sqlDataReader["InvoiceID"];
							if (obj156 != DBNull.Value)
							{
								oQD.InvoiceID = obj156.ToString();
							}
							object obj157 = sqlDataReader["IsInvoiced"];
							if (obj157 != DBNull.Value)
							{
								// Convert.ToBoolean on a string accepts only "True" or "False", in
								// any case. A bit column's ToString gives one of those. A numeric
								// column would give "1" or "0" and throw FormatException.
								oQD.IsInvoiced = Convert.ToBoolean(obj157.ToString());
							}
							object obj158 = sqlDataReader["CreditDiffAmt1"];
							if (obj158 != DBNull.Value)
							{
								oQD.CreditDiffAmt1 = Convert.ToDouble(obj158);
							}
							object obj159 = sqlDataReader["CreditDiffAmt2"];
							if (obj159 != DBNull.Value)
							{
								oQD.CreditDiffAmt2 = Convert.ToDouble(obj159);
							}
							object obj160 = sqlDataReader["CreditDiffAmt3"];
							if (obj160 != DBNull.Value)
							{
								oQD.CreditDiffAmt3 = Convert.ToDouble(obj160);
							}
							object obj161 = sqlDataReader["SpecialOrderEngineerOnOrder"];
							if (obj161 != DBNull.Value)
							{
								oQD.SpecialOrderEngineerOnOrder = Convert.ToBoolean(obj161);
							}
							object obj162 = sqlDataReader["SpecialOrderAssignedToUserID"];
							if (obj162 != DBNull.Value)
							{
								oQD.SpecialOrderAssignedToUserID = (Guid)obj162;
							}
							object obj163 = sqlDataReader["EngineeringDate"];
							if (obj163 != DBNull.Value)
							{
								oQD.EngineeringDate = Convert.ToDateTime(obj163);
							}
							object obj164 = sqlDataReader["SpecialOrderOwnerUserID"];
							if (obj164 != DBNull.Value)
							{
								oQD.SpecialOrderOwnerUserID = (Guid)obj164;
							}
							object obj165 = sqlDataReader["FirstSentToEngineeringDate"];
							if (obj165 != DBNull.Value)
							{
								oQD.FirstSentToEngineeringDate = Convert.ToDateTime(obj165);
							}
							object obj166 = sqlDataReader["OrderDateTime"];
							if (obj166 != DBNull.Value)
							{
								oQD.OrderDateTime = Convert.ToDateTime(obj166);
							}
							object obj167 = sqlDataReader["SourceQuoteID"];
							if (obj167 != DBNull.Value)
							{
								oQD.SourceQuoteID = (Guid)obj167;
							}
							object obj168 = sqlDataReader["SiteMeasurementDate"];
							if (obj168 != DBNull.Value)
							{
								oQD.SiteMeasurementDate = Convert.ToDateTime(obj168);
							}
							object obj169 = sqlDataReader["SiteMeasurementStatus"];
							if (obj169 != DBNull.Value)
							{
								oQD.SiteMeasurementStatus = (SiteMeasurementStatuses)Convert.ToInt32(obj169);
							}
							object obj170 = sqlDataReader["ClientIntegrationID"];
							if (obj170 != DBNull.Value)
							{
								oQD.ClientIntegrationID = obj170.ToString();
							}
							object obj171 = sqlDataReader["ClientIntegrationID2"];
							if (obj171 != DBNull.Value)
							{
								oQD.ClientIntegrationID2 = obj171.ToString();
							}
							// Column lookup by name falls back to a case-insensitive match.
							// Field1, Field2 and Field3 therefore read the same columns as field1
							// to field3 in the loop above, and that text goes into Lot, Block and
							// Model as well.
							object obj172 = sqlDataReader["Field1"];
							if (obj172 != DBNull.Value)
							{
								oQD.Lot = obj172.ToString();
							}
							object obj173 = sqlDataReader["Field2"];
							if (obj173 != DBNull.Value)
							{
								oQD.Block = obj173.ToString();
							}
							object obj174 = sqlDataReader["Field3"];
							if (obj174 != DBNull.Value)
							{
								oQD.Model = obj174.ToString();
							}
							object obj175 = sqlDataReader["QuoteVerificationStatus"];
							if (obj175 != DBNull.Value)
							{
								oQD.QuoteVerificationStatus = (QuoteVerificationStatuses)Convert.ToInt32(obj175);
							}
							object obj176 = sqlDataReader["QuoteVerificationCompletedUserID"];
							if (obj176 != DBNull.Value)
							{
								oQD.QuoteVerificationCompletedUserID = (Guid)obj176;
							}
							object obj177 = sqlDataReader["QuoteVerificationStatusModifiedUserID"];
							if (obj177 != DBNull.Value)
							{
								oQD.QuoteVerificationStatusModifiedUserID = (Guid)obj177;
							}
							object obj178 = sqlDataReader["ForceQuoteVerification"];
							if (obj178 != DBNull.Value)
							{
								// Any nonzero byte gives true. Going through Convert.ToByte means
								// a value outside 0..255 throws OverflowException instead of
								// reading as true.
								oQD.ForceQuoteVerification = Convert.ToBoolean(Convert.ToByte(obj178));
							}
							object obj179 = sqlDataReader["ConstructionType"];
							if (obj179 != DBNull.Value)
							{
								// The column and property names differ here: ConstructionType goes
								// into BusinessSegment and ConstructionSubType into OrderType.
								oQD.BusinessSegment = Convert.ToInt32(obj179);
							}
							object obj180 = sqlDataReader["ConstructionSubType"];
							if (obj180 != DBNull.Value)
							{
								oQD.OrderType = Convert.ToInt32(obj180);
							}
							object obj181 = sqlDataReader["CurrencyID"];
							if (obj181 != DBNull.Value)
							{
								oQD.CurrencyID = Convert.ToInt32(obj181);
							}
							object obj182 = sqlDataReader["TotalSurtax"];
							if (obj182 != DBNull.Value)
							{
								// TotalSurtax and DevFundEst are kept as decimal, unlike the other
								// totals, which are converted to double.
								oQD.TotalSurtaxAmt = Convert.ToDecimal(obj182);
							}
							object obj183 = sqlDataReader["WorkflowQueueStatus"];
							if (obj183 != DBNull.Value)
							{
								oQD.WorkflowQueueQuoteStatus = Convert.ToInt32(obj183);
							}
							object obj184 = sqlDataReader["WorkflowQueueLastChangedDate"];
							if (obj184 != DBNull.Value)
							{
								oQD.WorkflowQueueLastChangedDate = Convert.ToDateTime(obj184);
							}
							object obj185 = sqlDataReader["ServiceType"];
							if (obj185 != DBNull.Value)
							{
								oQD.ServiceType = (ServiceTypes)Convert.ToInt32(obj185);
							}
							object obj186 = sqlDataReader["PKCustomSetupChargeRemoved"];
							if (obj186 != DBNull.Value)
							{
								oQD.PKCustomSetupChargeRemoved = Convert.ToBoolean(obj186);
							}
							object obj187 = sqlDataReader["AllLinesPastLRD"];
							if (obj187 != DBNull.Value)
							{
								oQD.AllLinesPastLRD = Convert.ToBoolean(obj187);
							}
							object obj188 = sqlDataReader["TemplateInfo"];
							if (obj188 != DBNull.Value)
							{
								// TemplateInfo is loaded in place rather than replaced, so it must
								// already exist on oQD. The column is read as text, not as
								// compressed bytes.
								oQD.TemplateInfo.LoadSerialization(obj188.ToString());
							}
							object obj189 = sqlDataReader["RetentionBillDate"];
							if (obj189 != DBNull.Value)
							{
								oQD.RetentionBillDate = Convert.ToDateTime(obj189);
							}
							object obj190 = sqlDataReader["ShippingBranchID"];
							if (obj190 != DBNull.Value)
							{
								oQD.ShippingBranchID = (Guid)obj190;
							}
							object obj191 = sqlDataReader["TotalDealerPrice"];
							if (obj191 != DBNull.Value)
							{
								oQD.TotalDealerPrice = Convert.ToDouble(obj191);
							}
							object obj192 = sqlDataReader["TotalTwoStepPrice"];
							if (obj192 != DBNull.Value)
							{
								oQD.TotalTwoStepPrice = Convert.ToDouble(obj192);
							}
							object obj193 = sqlDataReader["TotalCustomerPrice"];
							if (obj193 != DBNull.Value)
							{
								oQD.TotalCustomerPrice = Convert.ToDouble(obj193);
							}
							object obj194 = sqlDataReader["OriginalTotalCustomerPrice"];
							if (obj194 != DBNull.Value)
							{
								oQD.OriginalTotalCustomerPrice = Convert.ToDouble(obj194);
							}
							object obj195 = sqlDataReader["ShipDateLocked"];
							if (obj195 != DBNull.Value)
							{
								oQD.ShipDateLocked = Convert.ToBoolean(obj195);
							}
							object obj196 = sqlDataReader["ExtendedInstallWarranty"];
							if (obj196 != DBNull.Value)
							{
								oQD.ExtendedInstallWarranty = Convert.ToBoolean(obj196);
							}
							object obj197 = sqlDataReader["DevFundStatus"];
							if (obj197 != DBNull.Value)
							{
								oQD.DevFundStatus = (DevFundStatuses)Convert.ToInt32(obj197);
							}
							object obj198 = sqlDataReader["DevFundDate"];
							if (obj198 != DBNull.Value)
							{
								oQD.DevFundDate = (DateTime)obj198;
							}
							object obj199 = sqlDataReader["DevFundEst"];
							if (obj199 != DBNull.Value)
							{
								oQD.DevFundEst = Convert.ToDecimal(obj199);
							}
							object obj200 = sqlDataReader["QuoteShell"];
							if (obj200 != DBNull.Value)
							{
								oQD.QuoteShell = Convert.ToBoolean(obj200);
							}
							object obj201 = sqlDataReader["NumberOfTimesOrdered"];
							if (obj201 != DBNull.Value)
							{
								oQD.NumberOfTimesOrdered = Convert.ToInt32(obj201);
							}
							object obj202 = sqlDataReader["WebContainerType"];
							if (obj202 != DBNull.Value)
							{
								oQD.WebContainerType = (WebContainerType)Convert.ToInt32(obj202);
							}
							object obj203 = sqlDataReader["OrderBy"];
							if (obj203 != DBNull.Value)
							{
								oQD.OrderBy = (Guid)obj203;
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
				oQD.ParentQuotes = this.LoadParentQuotes(oQD.QuotationID, sqlConnection);
				oQD.ChildQuotes = this.LoadChildQuotes(oQD.QuotationID, null, sqlConnection);
				oQD.SetupCharges = this.LoadSetupCharges(oQD.QuotationID, sqlConnection);
				oQD.quoteShippingInfo = this.LoadQuoteShippingAddress(oQD.QuotationID, sqlConnection);
				oQD.QuoteBillingInfo = this.LoadQuoteBillingAddress(oQD.QuotationID, sqlConnection);
				oQD.WarrantyInfo = this.LoadWarrantyInfo(oQD.QuotationID, sqlConnection);
				oQD.ManagedAccessories = this.LoadManagedAccessories(oQD.QuotationID, sqlConnection);
				oQD.LinePKAttributes = this.LoadQuoteTotalLinePKAttributes(oQD.QuotationID, sqlConnection);
				// A PriceBook of 0 means no price book, so the backend-name lookup is skipped. A
				// NULL PriceBookID leaves whatever PriceBook oQD already had.
				if (oQD.PriceBook != 0)
				{
					oQD.PriceBookBackendName = this.GetPriceBookObjectWithConnection(oQD.PriceBook, sqlConnection).BackendName;
				}
				// Guid.Empty means no two-step company. The markup type and discounts are fetched
				// only for a real ID.
				if (oQD.TwoStepCompanyID != Guid.Empty)
				{
					oQD.TwoStepCompanyMarkupPriceType = this.GetTwoStepCompanyMarkupPriceType(oQD.TwoStepCompanyID, (DbConnection)sqlConnection);
					oQD.TwoStepCompanyDiscounts = this.GetTwoStepCompanyDiscounts(oQD.TwoStepCompanyID, (DbConnection)sqlConnection);
				}
				oQD.ShipDateExclusions = this.GetShipDateExclusionsForQuote(oQD.QuotationID, sqlConnection);
				oQD.AssociatedProductGroups = this.GetAssociatedProductGroups(oQD.QuotationID, sqlConnection);
				// Promotional customer prices are loaded only when configuration is present and
				// the option is on. They are priced as of DateTime.Today, which is local midnight.
				if (this.AppConfig != null && this.AppConfig.ShowPromotionalCustomerPricing)
				{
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
			return flag;
		}
	}
}
