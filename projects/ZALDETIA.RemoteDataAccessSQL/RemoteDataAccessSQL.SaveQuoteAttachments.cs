/*
 * Saves and reloads quote attachments, their signed-document rows and their signatures, along with
 * workflow statuses and groups, against SQL Server through ADO.NET. Saving a quote runs one
 * parameterised batch per attachment. The batch upserts on AttachmentID, can upsert a
 * SignedDocuments row, and is followed by a rewrite of that document's signatures; the saved IDs
 * then go to DeleteQuoteAttachments. Loading does the reverse: one joined query fills the
 * attachments, then a second pass on the same command reads the signatures of each signed
 * document. The quote methods use an open connection from the caller, while the workflow and
 * single-attachment methods open their own from sDataBaseLocation; the workflow saves delete
 * before inserting and finish by calling UpdateUserLastUpdateDateAllUsers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using WeltaRia;



namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        
        /// <summary>
        /// pplusConn must already be open, and every command here runs on it with no transaction
        /// created in this method, so an exception partway through leaves the earlier attachments
        /// already written.
        /// </summary>
        public void SaveQuoteAttachments(clsQuotation oQD, SqlConnection pplusConn)
        {
            #region Quote Attachments
            
            // Collects the QuoteAttachmentID of each saved attachment as a comma-separated list
            // for DeleteQuoteAttachments at the end; for IDs 12 and 15 it ends as "12,15".
            string sAttachmentIDs = String.Empty;
            
            // The batch matches on AttachmentID alone. When @Data is NULL, the update branch
            // leaves AttachmentData as stored, while a new row is inserted with NULL data. It then
            // reads back the row's QuoteAttachmentID. For type 2 it finds or creates the
            // SignedDocuments row for that quote and attachment and returns its ID through the
            // output @SignedDocumentID, which otherwise stays NULL. The final SELECT produces the
            // single row the reader reads.
            string sAttachment = @"SET @SignedDocumentID = NULL; --XYA 12/15 TQ-125
	IF @CreatedDate IS NULL SET @CreatedDate=GetDate();  --*XYB 10/09/14 WPL032267 Default CreatedDate to GetDate()

	--*XYC+1 10/09/13 WPL29119 Remove QuoteID from where clause to improve performance
	IF EXISTS (SELECT 1 FROM QuoteAttachments WHERE AttachmentID = @AttachmentID)	
	BEGIN
	
		IF (@Data IS NOT NULL)
		BEGIN
			
		
			UPDATE QuoteAttachments
			SET QuoteID = @QuoteID,
				LineItemMasterID = @LineItemMasterID,
				AttachmentData = @Data,			
				AttachmentCreatedDate = @CreatedDate,
				AttachmentFilename = @FileName,
				AttachmentHashCode = @Hashcode,
				AttachmentDescription = @Description,
				ShowInReports = @ShowInReports,
				Thumbnail = @Thumbnail,
				AttachmentType = @AttachmentType,
				AttachmentSource = @AttachmentSource,
				LineID = @LineID,
				AttachmentNumber = @AttachmentNumber,
				AccessScope = @AccessScope --*XYD++ 01/10/18 WEB-1448
			--*XYC+1 10/09/13 WPL29119 Remove QuoteID from where clause to improve performance
			WHERE AttachmentID = @AttachmentID
				
		END	
		ELSE
		BEGIN
		
			UPDATE QuoteAttachments
			SET QuoteID = @QuoteID,
				LineItemMasterID = @LineItemMasterID,				
				AttachmentCreatedDate = @CreatedDate,
				AttachmentFilename = @FileName,
				AttachmentHashCode = @Hashcode,
				AttachmentDescription = @Description,
				ShowInReports = @ShowInReports,
				Thumbnail = @Thumbnail,
				AttachmentType = @AttachmentType,
				AttachmentSource = @AttachmentSource,
				LineID = @LineID,
				AttachmentNumber = @AttachmentNumber,
				AccessScope = @AccessScope --*XYD++ 01/10/18 WEB-1448	
			--*XYC+1 10/09/13 WPL29119 Remove QuoteID from where clause to improve performance
			WHERE AttachmentID = @AttachmentID
		
		END
			
	END
	ELSE
	BEGIN
		--*XYD+parameter 01/10/18 WEB-1448 Include InternalOnly in insert
		INSERT INTO QuoteAttachments
		(QuoteID, LineItemMasterID, AttachmentData, AttachmentCreatedDate, AttachmentFilename, AttachmentHashcode, AttachmentDescription, ShowInReports, Thumbnail, AttachmentID, AttachmentType, AttachmentSource, LineID, AttachmentNumber, AccessScope)
		VALUES (@QuoteID, @LineItemMasterID, @Data, @CreatedDate, @Filename, @Hashcode, @Description, @ShowInReports, @Thumbnail, @AttachmentID, @AttachmentType, @AttachmentSource, @LineID, @AttachmentNumber, @AccessScope)
	
	END
		
	--XYA+3 12/15 TQ-125 calculate higher up
	DECLARE @QuoteAttachmentID INT;    
	SELECT @QuoteAttachmentID = QuoteAttachmentID FROM QuoteAttachments  --*XYC+1 10/09/13 WPL29119 Remove QuoteID from where clause to improve performance
	WHERE AttachmentID = @AttachmentID			
		
	--XYA 12/15 TQ-125 save signed document row for an attachment that is a report
	IF @AttachmentType = 2
	BEGIN	
	  SELECT @SignedDocumentID = SignedDocumentID 
	  FROM SignedDocuments 
	  WHERE QuoteID = @QuoteID AND QuoteAttachmentID = @QuoteAttachmentID	  
	  
	  IF @SignedDocumentID IS NULL
	  BEGIN
	    INSERT SignedDocuments (QuoteID, UserID, SignatureTime, DocumentDataComp, ReportID, QuoteAttachmentID)
	    VALUES (@QuoteID, @UserID, @CreatedDate, NULL, @ReportID, @QuoteAttachmentID)
	    SET @SignedDocumentID = SCOPE_IDENTITY();
	  END
	  ELSE
	  BEGIN
	    UPDATE SignedDocuments
	    SET QuoteID = @QuoteID, UserID = @UserID, SignatureTime = @CreatedDate, DocumentDataComp = NULL, ReportID = @ReportID, QuoteAttachmentID = @QuoteAttachmentID
	    WHERE SignedDocumentID = @SignedDocumentID
	  END
	END	

    SELECT @QuoteAttachmentID as QuoteAttachmentID; --XYA 12/15 TQ-125 calculate higher up";
            // Attachments are saved in list order; an empty list runs no batch and passes an empty
            // ID string to DeleteQuoteAttachments.
            foreach (QuoteAttachmentBase oQA in oQD.QuoteAttachments)
            {
                // A new command per attachment keeps each parameter set separate, because the same
                // parameter names are added again on every pass.
                SqlCommand cmd = new SqlCommand(sAttachment, pplusConn);

                cmd.CommandType = System.Data.CommandType.Text;
                cmd.Parameters.AddWithValue("@AttachmentID", oQA.AttachmentID);
                cmd.Parameters.AddWithValue("@QuoteID", oQA.QuoteID);
                // Guid.Empty is sent as NULL, and the same mapping is used for LineID, UserID and
                // ReportID below.
                if (oQA.LineItemMasterID != Guid.Empty)
                {
                    cmd.Parameters.AddWithValue("@LineItemMasterID", oQA.LineItemMasterID);
                }
                else
                {
                    cmd.Parameters.AddWithValue("@LineItemMasterID", DBNull.Value);
                }
                // Null and empty descriptions are both stored as NULL. The parameter's SqlDbType
                // comes from DetermineI18NStatus.GetVarCharType(ConnectionString) rather than
                // being inferred from the .NET string, and the same applies to @FileName.
                if (String.IsNullOrEmpty(oQA.Description))
                {
                    cmd.Parameters.Add(new SqlParameter("@Description", DBNull.Value) { SqlDbType = DetermineI18NStatus.GetVarCharType(ConnectionString) });
                }
                else
                {
                    cmd.Parameters.Add(new SqlParameter("@Description", oQA.Description) { SqlDbType = DetermineI18NStatus.GetVarCharType(ConnectionString) });
                }
                // Bytes are sent only for an attachment marked Dirty that has data; otherwise
                // @Data is NULL and the update keeps the stored data. LoadQuoteAttachments clears
                // Dirty, so a quote that is loaded and saved unchanged does not resend its
                // attachment data.
                if (oQA.Dirty && oQA.AttachmentData != null)
                {
                    cmd.Parameters.Add(new SqlParameter("@Data", oQA.AttachmentData) { SqlDbType = SqlDbType.Image });
                }
                else
                {
                    // The NULL parameter is still typed as Image, matching the column it is
                    // written to.
                    SqlParameter p = new SqlParameter("@Data", SqlDbType.Image);
                    p.Value = DBNull.Value;
                    cmd.Parameters.Add(p);
                }


                // DateTime.MinValue marks an unset date and is replaced with GetServerTime(), so
                // the batch's own GetDate() fallback applies only when NULL arrives.
                if (oQA.AttachmentCreatedDate == DateTime.MinValue)
                {
                    cmd.Parameters.AddWithValue("@CreatedDate", GetServerTime());
                }
                else
                {
                    cmd.Parameters.AddWithValue("@CreatedDate", oQA.AttachmentCreatedDate);
                }
                cmd.Parameters.Add(new SqlParameter("@FileName", oQA.AttachmentFileName) { SqlDbType = DetermineI18NStatus.GetVarCharType(ConnectionString) });
                cmd.Parameters.AddWithValue("@Hashcode", oQA.AttachmentHashCode);
                cmd.Parameters.AddWithValue("@ShowInReports", oQA.ShowInReports);
                // Enums are sent as their integer values; the batch compares @AttachmentType with
                // 2 to decide whether to write a SignedDocuments row.
                cmd.Parameters.AddWithValue("@AttachmentType", Convert.ToInt32(oQA.AttachmentType));
                cmd.Parameters.AddWithValue("@AttachmentSource", Convert.ToInt32(oQA.AttachmentSource));
                if (oQA.LineID != Guid.Empty)
                {
                    cmd.Parameters.AddWithValue("@LineID", oQA.LineID);
                }
                else
                {
                    cmd.Parameters.AddWithValue("@LineID", DBNull.Value);
                }

                cmd.Parameters.AddWithValue("@AttachmentNumber", oQA.AttachmentNumber);

                if (oQA.Thumbnail != null)
                {
                    cmd.Parameters.Add(new SqlParameter("@Thumbnail", oQA.Thumbnail) { SqlDbType = SqlDbType.Image });
                }
                else
                {
                    SqlParameter p = new SqlParameter("@Thumbnail", SqlDbType.Image);
                    p.Value = DBNull.Value;
                    cmd.Parameters.Add(p);
                }

                // User and report IDs are used only by the SignedDocuments insert or update inside
                // the batch.
                cmd.Parameters.AddWithValue("@UserID", oQA.UserID == Guid.Empty ? (object)DBNull.Value : oQA.UserID);
                cmd.Parameters.AddWithValue("@ReportID", oQA.ReportID == Guid.Empty ? (object)DBNull.Value : oQA.ReportID);
                // Declared as output so the ID the batch finds or creates can be read afterwards.
                // The batch sets it to NULL first, so no input value is supplied.
                SqlParameter signedDocParam = cmd.Parameters.Add("@SignedDocumentID", SqlDbType.Int);
                signedDocParam.Direction = ParameterDirection.Output;
                cmd.Parameters.AddWithValue("@AccessScope", oQA.AccessScope);
                // An output parameter's value is available only after the reader is closed, which
                // is why signedDocParam is read after this using block ends.
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    // If no row comes back, QuoteAttachmentID keeps its previous value, and that
                    // value still goes into the ID list.
                    if (dr.Read())
                    {
                        oQA.QuoteAttachmentID = Convert.ToInt32(dr["QuoteAttachmentID"]);
                    }
                }

                sAttachmentIDs += oQA.QuoteAttachmentID.ToString() + ",";


                // DBNull here means the batch wrote no signed document for this attachment, so its
                // signatures are neither cleared nor written.
                if (signedDocParam.Value != DBNull.Value)
                {
                    int SignedDocID = Convert.ToInt32(signedDocParam.Value);
                    SqlCommand cmdSigDoc = pplusConn.CreateCommand();

                    //remove all signatures in case there are fewer now than before.
                    cmdSigDoc.CommandText = "DELETE FROM SignedDocumentsSignatures WHERE SignedDocumentID = @SignedDocumentID";
                    cmdSigDoc.Parameters.AddWithValue("@SignedDocumentID", SignedDocID);
                    cmdSigDoc.ExecuteNonQuery();

                    // With null or empty Signatures, the delete above leaves the document with no
                    // signature rows.
                    if (oQA.Signatures != null && oQA.Signatures.Count > 0)
                    {
                        cmdSigDoc.CommandText = "INSERT SignedDocumentsSignatures (SignedDocumentID, SignatureType, Name, SignatureDate) VALUES (@SignedDocumentID, @SignatureType, @SignatureName, @SignatureDate)";
                        foreach (SignedDocumentSignature sig in oQA.Signatures)
                        {
                            // The one command is reused for every insert. Clearing the parameters
                            // on each pass stops the same names from being added twice.
                            cmdSigDoc.Parameters.Clear();
                            cmdSigDoc.Parameters.AddWithValue("@SignedDocumentID", SignedDocID);
                            cmdSigDoc.Parameters.AddWithValue("@SignatureType", Convert.ToInt32(sig.SignatureType));
                            // A null name is stored as an empty string and a MinValue date as
                            // NULL; LoadQuoteAttachments maps a NULL date back to MinValue.
                            cmdSigDoc.Parameters.AddWithValue("@SignatureName", sig.Name ?? String.Empty);
                            cmdSigDoc.Parameters.AddWithValue("@SignatureDate", sig.SignatureDate == DateTime.MinValue ? (object)DBNull.Value : sig.SignatureDate);
                            cmdSigDoc.ExecuteNonQuery();
                        }
                    }
                }
            }

            // Drops the trailing comma; with no attachments the string stays empty.
            if (sAttachmentIDs.Length > 0)
            {
                sAttachmentIDs = sAttachmentIDs.Substring(0, sAttachmentIDs.Length - 1);
            }


            // Called after the loop, so it receives the quote's ID together with every ID saved in
            // this call.
            DeleteQuoteAttachments(oQD.QuotationID, pplusConn, sAttachmentIDs);

            #endregion


        }

        /// <summary>
        /// Runs the stored procedure DeleteQuoteAttachments with the quote ID and the
        /// comma-separated string exactly as SaveQuoteAttachments built it; the string is passed as
        /// one parameter and is not split here.
        /// </summary>
        private void DeleteQuoteAttachments(Guid QuoteID, SqlConnection pplusConn, String AttachmentIDs)
        {
            SqlCommand cmd = new SqlCommand("DeleteQuoteAttachments", pplusConn);
            cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
            cmd.Parameters.AddWithValue("@AttachmentIDs", AttachmentIDs);
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.ExecuteNonQuery();
        }


        /// <summary>
        /// load project data or refresh project data based on opportunity
        /// </summary>
        private void LoadProjectData(clsQuotation oQD, SqlConnection oPPlusConn, bool alwaysLoadProject)
        {
            // A negative ProjectID means no project is known yet, and alwaysLoadProject forces a
            // fresh lookup. GetProjectID receives the project-level-data setting, or false when
            // AppConfig is null.
            if (oQD.ProjectID < 0 | alwaysLoadProject)
            {
                oQD.ProjectID = GetProjectID(oQD.ProjectName, oQD.Opportunity.ID, AppConfig != null ? AppConfig.ProjectLevelDataForOpportunities : false);
            }

            // ProjectInfo is replaced only when the lookup gives a non-negative ID; otherwise it
            // keeps whatever it held.
            if (oQD.ProjectID >= 0)
            {
                oQD.ProjectInfo = LoadProject(oQD.ProjectID);
            }

            // Applies only when project-level data is configured and the quote has an opportunity
            // that differs from the one on the loaded project, or the project has none. The method
            // then calls itself with alwaysLoadProject true, and that call skips this check, so
            // the recursion goes one level deep. For example, a quote on opportunity B whose
            // project records opportunity A is looked up again using B.
            if (!alwaysLoadProject && AppConfig != null && AppConfig.ProjectLevelDataForOpportunities && !String.IsNullOrEmpty(oQD.Opportunity.ID) &&
                (String.IsNullOrEmpty(oQD.ProjectInfo.OpportunityID) || oQD.Opportunity.ID != oQD.ProjectInfo.OpportunityID))
            {
                // reload the project data based on the opportunity
                LoadProjectData(oQD, oPPlusConn, true);
            }
        }
        
        /// <summary>
        /// Reads by column position, so LoadQuoteDiscounts must return ID, name, price-level byte,
        /// value, value-type byte and the two charge flags in that order. The typed getters throw
        /// on NULL, and the bytes are cast to the enums with no range check.
        /// </summary>
        private QuoteDiscountList LoadQuoteDiscounts(Guid quoteID, SqlConnection pplusConn)
        {
            QuoteDiscountList discounts = new QuoteDiscountList();
            SqlCommand cmd = new SqlCommand("LoadQuoteDiscounts",pplusConn) { CommandType=CommandType.StoredProcedure};
            cmd.Parameters.AddWithValue("@QuoteID", quoteID);
            using (SqlDataReader rdr = cmd.ExecuteReader())
            {
                while(rdr.Read())
                {
                    QuoteDiscount d = new QuoteDiscount();                    
                    d.ID = rdr.GetInt32(0);
                    d.Name = rdr.GetString(1);
                    d.PriceLevel = (QuoteDiscountPriceLevel) rdr.GetByte(2);
                    d.Value = rdr.GetDecimal(3);
                    d.ValueType = (QuoteDiscountValueType) rdr.GetByte(4);
                    d.IncludeCharges = rdr.GetBoolean(5);
                    d.IncludeSetupCharges = rdr.GetBoolean(6);
                    discounts.Add(d);
                }
            }
            return discounts;
        }
        
        /// <summary>
        /// A null hash list loads metadata only; a non-null list also selects AttachmentData.
        /// Results are appended to oQD.QuoteAttachments, which is not cleared first.
        /// </summary>
        private void LoadQuoteAttachments(clsQuotation oQD, SqlConnection pplusConn, AttachmentHashCodeList attachmentHashCodeList)
        {
            bool bLoadData = attachmentHashCodeList != null;
            // Maps each SignedDocumentID to its attachment so that its signatures can be queried
            // after the first reader is closed, because the connection cannot run a second command
            // while that reader is open.
            Dictionary<int, QuoteAttachmentBase> signedDocuments = new Dictionary<int, QuoteAttachmentBase>();
            String attachmentSELECT = @"SELECT QA.QuoteAttachmentID,QA.QuoteID,QA.LineItemMasterID"; 
            if (bLoadData)
            {
                attachmentSELECT += ",QA.AttachmentData";
            }
            attachmentSELECT += ",QA.AttachmentCreatedDate,QA.AttachmentFileName,QA.AttachmentHashCode,QA.AttachmentDescription, QA.ShowInReports, QA.Thumbnail, QA.AttachmentID,QA.AttachmentType, QA.AttachmentSource, QA.LineID, QA.AttachmentNumber, QA.AccessScope";// Added tables for signature related fields with an outer join ON statement for signed documents on attachments.
            attachmentSELECT += ",SD.SignedDocumentID,SD.UserID,SD.ReportID";
            attachmentSELECT += " FROM QuoteAttachments QA";
            // The left outer join keeps attachments that have no signed document; for those rows
            // the SD columns come back NULL.
            attachmentSELECT += " LEFT OUTER JOIN SignedDocuments SD ON QA.QuoteAttachmentID = SD.QuoteAttachmentID";
            attachmentSELECT += " WHERE QA.QuoteID = @QuoteID";
            using (SqlCommand cmd = CreateCommand(pplusConn, attachmentSELECT, CommandType.Text))
            {
                cmd.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        QuoteAttachmentBase oQA = new QuoteAttachmentBase();
                        oQA.QuoteAttachmentID = Convert.ToInt32(dr["QuoteAttachmentID"]);
                        oQA.QuoteID = new Guid(dr["QuoteID"].ToString());
                        if (dr["LineItemMasterID"] != DBNull.Value)
                        {
                            oQA.LineItemMasterID = new Guid(dr["LineItemMasterID"].ToString());
                        }
                        oQA.AttachmentHashCode = dr["AttachmentHashCode"].ToString().Trim();

                        // The AttachmentData column exists only when bLoadData is true, so the
                        // short-circuit order keeps the reader from being asked for a column that
                        // was not selected.
                        if (bLoadData && dr["AttachmentData"] != DBNull.Value)
                        {
                            //Check attachmentHashCodeList
                            bool bFoundDocument = false;
                            string sHashCode = String.Empty;
                            foreach (AttachmentHashCode tmpAttachmentHashCode in attachmentHashCodeList)
                            {
                                //if found
                                if (tmpAttachmentHashCode.AttachmentID == oQA.AttachmentID)
                                {
                                    sHashCode = tmpAttachmentHashCode.HashCode;
                                    bFoundDocument = true;
                                    break;
                                }
                            }

                            if (bFoundDocument)
                            {
                                //check Hash Code
                                if (oQA.AttachmentHashCode != sHashCode)
                                {
                                    //Populate Attachment Data
                                    oQA.AttachmentData = (byte[])dr["AttachmentData"];
                                }
                            }
                            else
                            {
                                //Populate Attachment Data
                                oQA.AttachmentData = (byte[])dr["AttachmentData"];
                            }
                        }

                        // The created date and file name are read without a DBNull check; a NULL
                        // created date makes Convert.ToDateTime throw.
                        oQA.AttachmentCreatedDate = Convert.ToDateTime(dr["AttachmentCreatedDate"]);
                        oQA.AttachmentFileName = dr["AttachmentFileName"].ToString();
                        if (dr["AttachmentDescription"] != DBNull.Value)
                        {
                            oQA.Description = dr["AttachmentDescription"].ToString();
                        }
                        if (dr["ShowInReports"] != DBNull.Value)
                        {
                            oQA.ShowInReports = Convert.ToBoolean(dr["ShowInReports"]);
                        }


                        if (dr["Thumbnail"] != DBNull.Value)
                        {
                            oQA.Thumbnail = (byte[])dr["Thumbnail"];
                        }

                        if (dr["AttachmentID"] != DBNull.Value)
                        {
                            oQA.AttachmentID = new Guid(dr["AttachmentID"].ToString());
                        }

                        if (dr["AttachmentType"] != DBNull.Value)
                        {
                            oQA.AttachmentType = (QuoteAttachmentType)(Convert.ToInt32(dr["AttachmentType"]));
                        }
                        if (dr["AttachmentSource"] != DBNull.Value)
                        {
                            oQA.AttachmentSource = (QuoteAttachmentSource)(Convert.ToInt32(dr["AttachmentSource"]));
                        }
                        if (dr["LineID"] != DBNull.Value)
                        {
                            oQA.LineID = new Guid(dr["LineID"].ToString());
                        }
                        if (dr["AttachmentNumber"] != DBNull.Value)
                        {
                            oQA.AttachmentNumber = Convert.ToInt32(dr["AttachmentNumber"]);
                        }

                        // Rows joined to a signed document register it for the signature pass and
                        // take its report and user IDs. NULL is read as Guid.Empty, the value that
                        // SaveQuoteAttachments turns back into NULL.
                        if (dr["SignedDocumentID"] != DBNull.Value)
                        {
                            int signedDocID = Convert.ToInt32(dr["SignedDocumentID"]);
                            signedDocuments[signedDocID] = oQA;
                            oQA.ReportID = dr["ReportID"] == DBNull.Value ? Guid.Empty : (Guid)dr["ReportID"];
                            oQA.UserID = dr["UserID"] == DBNull.Value ? Guid.Empty : (Guid)dr["UserID"];
                        }

                        if (dr["AccessScope"] != DBNull.Value)
                        {
                            oQA.AccessScope = (QuoteAttachmentAccessScope)(Convert.ToInt32(dr["AccessScope"]));
                        }

                        // Clearing Dirty means a later save sends no data for this attachment.
                        // DataLoaded is true only when bytes were actually copied from this row.
                        oQA.Dirty = false;
                        if (bLoadData && oQA.AttachmentData != null)
                        {
                            oQA.DataLoaded = true;
                        }
                        else
                        {
                            oQA.DataLoaded = false;
                        }
                        oQD.QuoteAttachments.Add(oQA);
                    }
                }

                // The same command is reused with new text once the first reader has been
                // disposed.
                if (signedDocuments.Count > 0)
                {
                    cmd.CommandText = "SELECT SignatureType,Name,SignatureDate FROM SignedDocumentsSignatures WHERE SignedDocumentID = @SignedDocumentID";
                    //This part loads the signatures of the signed documents for all of the attachments.
                    foreach (KeyValuePair<int, QuoteAttachmentBase> signedDoc in signedDocuments)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("SignedDocumentID", signedDoc.Key);
                        QuoteAttachmentBase attachment = signedDoc.Value;
                        using (SqlDataReader drSigs = cmd.ExecuteReader())
                        {
                            // Signatures is assigned only when rows exist, so a signed document
                            // without signature rows leaves the attachment's Signatures as it was.
                            if (drSigs.HasRows)
                            {
                                attachment.Signatures = new List<SignedDocumentSignature>();
                                while (drSigs.Read())
                                {
                                    SignedDocumentSignature signature = new SignedDocumentSignature();
                                    signature.SignatureType = (ZALRINEXSignatureType)Convert.ToInt32(drSigs["SignatureType"]);
                                    signature.Name = drSigs["Name"].ToString();
                                    // NULL dates become DateTime.MinValue, matching the value that
                                    // SaveQuoteAttachments stores as NULL.
                                    signature.SignatureDate = drSigs["SignatureDate"] == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(drSigs["SignatureDate"]);
                                    attachment.Signatures.Add(signature);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Opens its own connection to sDataBaseLocation and runs LoadQuoteAttachmentData for the
        /// attachment's quote and AttachmentID. It returns true on the first row whose first column
        /// is not NULL, after copying the bytes and setting DataLoaded. With no rows, or only
        /// NULLs, it returns false and leaves the attachment unchanged.
        /// </summary>
        public override bool FillQuoteAttachmentData(QuoteAttachmentBase Attachment)
        {
            bool result = false;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;  //AASQA Self connection                
                pplusConn.Open();

                SqlCommand cmd = new SqlCommand("LoadQuoteAttachmentData", pplusConn)
                {
                    CommandType = System.Data.CommandType.StoredProcedure
                };
                
                cmd.Parameters.AddWithValue("@QuoteID", Attachment.QuoteID);
                cmd.Parameters.AddWithValue("@AttachmentID", Attachment.AttachmentID);

                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        if (!rdr.IsDBNull(0))
                        {
                            Attachment.AttachmentData = (byte[])rdr[0];
                            Attachment.DataLoaded = true;
                            // Returning from inside the using blocks still disposes the reader and
                            // the connection.
                            return true;
                        }
                    }
                }

            }


            return result;
        }

        /// <summary>
        /// Replaces every stored workflow status with the list: DeleteWorkflowStatus runs first,
        /// then every item is inserted. The new IDs and shifted orders are written back to the list
        /// items.
        /// </summary>
        public override void SaveWorkflowStatus(WorkflowStatusList wsl)
        {
            int draftCount = 0;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                //AASQA Self connection
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                DeleteWorkflowStatus(pplusConn);
                // The "where 1=0" query returns no rows but gives the adapter the table's schema
                // and key, which SqlCommandBuilder needs to generate the insert command that
                // da.Update uses.
                SqlDataAdapter da = new SqlDataAdapter(new SqlCommand
                ("select * from WorkflowStatuses where 1=0", pplusConn) { CommandType = CommandType.Text });
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                SqlCommandBuilder cb = new SqlCommandBuilder(da);
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                DataSet ds = new DataSet();

                da.Fill(ds, "WorkflowStatuses");
                int statusID = 0;

                // The first pass finds the highest StatusID in the list, for numbering new items,
                // and counts the order-0 statuses of project or quote type.
                foreach (WorkflowStatus wsi in wsl)
                {
                    if (wsi.StatusID > statusID)
                    {
                        statusID = wsi.StatusID;
                    }
                    if (wsi.StatusOrder == 0)
                    {
                        if (wsi.StatusType == Convert.ToInt32(WorkflowStatusType.ProjectStatus))
                        {
                            draftCount++;
                        }
                        if (wsi.StatusType == Convert.ToInt32(WorkflowStatusType.QuoteStatus))
                        {
                            draftCount++;
                        }
                    }
                }
                foreach (WorkflowStatus wsi in wsl)
                {
                    DataRow row = ds.Tables[0].NewRow();

                    // A status with ID 0 gets one more than the highest ID in the list or already
                    // assigned. For example, IDs 4 then 0 store 4 then 5.
                    if (wsi.StatusID == 0)
                    {
                        wsi.StatusID = statusID + 1;
                    }
                    row["ID"] = wsi.StatusID;
                    row["Name"] = wsi.StatusName.Trim();
                    row["Type"] = wsi.StatusType;
                    // Non-zero orders are moved past the order-0 statuses counted above. For
                    // example, one project status and one quote status at order 0 give a
                    // draftCount of 2, so orders 1 and 2 are stored as 3 and 4. Because the shift
                    // is written back to wsi, saving the same list again shifts it again.
                    if (wsi.StatusOrder != 0)
                    {
                        wsi.StatusOrder = wsi.StatusOrder + draftCount;
                    }
                    row["StatusOrder"] = wsi.StatusOrder;

                    ds.Tables[0].Rows.Add(row);
                    if (wsi.StatusID > statusID)
                    {
                        statusID = wsi.StatusID;
                    }
                }

                // Every row is new, so Update issues only inserts; the sync procedure below runs
                // only after they succeed.
                da.Update(ds, "WorkflowStatuses");
                //This is now to notify the SyncService of update
                SqlCommand pplusCmd = new SqlCommand("UpdateUserLastUpdateDateAllUsers", pplusConn) { CommandType = CommandType.StoredProcedure };
                pplusCmd.ExecuteNonQuery();

                pplusConn.Close();
            }
        }

        private void DeleteWorkflowStatus(SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DeleteWorkflowStatus", pplusConn) { CommandType = CommandType.StoredProcedure };
            pplusCmd.ExecuteNonQuery();
        }

        public override void LoadWorkflowStatus(WorkflowStatusList wsl, int type)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                //AASQA Self connection                
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                SqlCommand cmd;
                if (type == -1)
                {
                    cmd = new SqlCommand("LoadWorkflowStatus", pplusConn);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                }
                else
                {
                    cmd = new SqlCommand("GetDefaultWorkflowStatus", pplusConn);
                    cmd.Parameters.AddWithValue("@Type", type);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                }
                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        WorkflowStatus wsi = new WorkflowStatus();
                        // GetInt32 and GetString throw when the ID or name is NULL.
                        wsi.StatusID = rdr.GetInt32(0);
                        wsi.StatusName = rdr.GetString(1).Trim();
                        int val = 0;
                        // Type and order go through ToString and TryParse, so a NULL or
                        // non-numeric value leaves the WorkflowStatus default in place instead of
                        // throwing.
                        if (int.TryParse(rdr.GetValue(2).ToString(), out val))
                        {
                            wsi.StatusType = val;
                        }
                        if (int.TryParse(rdr.GetValue(3).ToString(), out val))
                        {
                            wsi.StatusOrder = val;
                        }

                        wsl.Add(wsi);
                    }
                    rdr.Close();
                    pplusConn.Close();
                }
            }
        }

        // Group
        public override void SaveWorkflowGroup(WorkflowGrpList wgl)
        {
            // Deletes all groups and their status links, inserts the groups, then saves each
            // group's statuses under its new ID, all on this one connection.
            using (SqlConnection pplusConn = new SqlConnection())
            {
                //AASQA Self connection                
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                DeleteWorkflowGroup(pplusConn);
                DeleteWorkflowGroupStatuses(pplusConn);

                SqlDataAdapter da = new SqlDataAdapter(new SqlCommand
                ("select * from WorkflowGroup where 1=0", pplusConn) { CommandType = CommandType.Text });
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                SqlCommandBuilder cb = new SqlCommandBuilder(da);
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                DataSet ds = new DataSet();

                da.Fill(ds, "WorkflowGroup");

                // Group IDs are reassigned from 1 in list order and written back to each item, so
                // three groups become 1, 2 and 3 whatever IDs they had before.
                // SaveWorkflowGroupStatuses below receives these new IDs.
                int groupID = 1;

                foreach (WorkflowGrp wgi in wgl)
                {
                    DataRow row = ds.Tables[0].NewRow();
                    wgi.GroupID = groupID;
                    row["ID"] = wgi.GroupID;
                    row["Name"] = wgi.GroupName.Trim();
                    row["Security"] = wgi.GroupSecurity.Trim();

                    ds.Tables[0].Rows.Add(row);
                    groupID++;
                }

                da.Update(ds, "WorkflowGroup");

                // Runs after da.Update, so the group rows are already stored when their statuses
                // are saved.
                foreach (WorkflowGrp wgi in wgl)
                {
                    SaveWorkflowGroupStatuses(wgi.GroupStatuses, pplusConn, wgi.GroupID);
                }

                //This is now to notify the SyncService of update
                SqlCommand pplusCmd = new SqlCommand("UpdateUserLastUpdateDateAllUsers", pplusConn) { CommandType = CommandType.StoredProcedure };
                pplusCmd.ExecuteNonQuery();

                pplusConn.Close();
            }
        }

        private void DeleteWorkflowGroup(SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DeleteWorkflowGroup", pplusConn) { CommandType = CommandType.StoredProcedure };
            pplusCmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Groups are read and the reader is closed before the per-group status queries, because
        /// the connection cannot serve them while that reader is open. Results are appended to wgl.
        /// </summary>
        public override void LoadWorkflowGroup(WorkflowGrpList wgl)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                //AASQA Self connection                        
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand cmd = new SqlCommand("LoadWorkflowGroup", pplusConn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            WorkflowGrp wgi = new WorkflowGrp();
                            wgi.GroupID = rdr.GetInt32(0);
                            wgi.GroupName = rdr.GetString(1).Trim();
                            wgi.GroupSecurity = rdr.GetString(2).Trim();

                            wgl.Add(wgi);
                        }
                        rdr.Close();
                    }
                }
                // Each group gets a fresh WorkflowStatusList filled by GetWorkflowGroupStatuses
                // for its ID, which replaces any GroupStatuses it held.
                foreach (WorkflowGrp wgi in wgl)
                {
                    WorkflowStatusList wsl = new WorkflowStatusList();
                    GetWorkflowGroupStatuses(wsl, pplusConn, wgi.GroupID);

                    wgi.GroupStatuses = wsl;
                }
                pplusConn.Close();
            }
        }
    }
}
