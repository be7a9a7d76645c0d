/*
 * Sends each RetailSale quote of the configured clients whose Field5 is empty as a CST_ORD order
 * XML file. It loads quotes and their line items in one two-query batch, writes a file per quote
 * into a temp folder under the working path, uploads it with SharedLibrary.SendFileToFTP and then
 * passes status "1" to UpdateQuoteDealerIntegrationStatus. Initialize must run first to set the
 * connection strings, the escaped column and token list embedded in both queries, and the temp
 * folder. Line totals are summed in C# while items are written. Per-quote failures are recorded
 * with SetErrorOnQuote and make the result false without stopping the loop.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Xml;

using WeltaRia;

namespace ZALDETIA.EvlaRa
{

    public class InitialOrder : BaseProcessingClass
    {
        private string m_sFENMEROConnectionString = "";
        private string m_sFTPConnectionString = "";
        /// <summary>
        /// Becomes a bracket-quoted column name in Initialize; both queries paste it after "C.".
        /// </summary>
        private string m_sClientsTokenField = "";
        /// <summary>
        /// Becomes a quoted SQL literal list in Initialize and is used in both IN clauses.
        /// </summary>
        private string m_sTokensForJalnenexIntegration = "";
        private string m_sTempFilesPath = "";

        private int m_iLockID = 0;
        private IntegrationConfiguration m_oIntegrationConfig = null;
        private IntegrationObject m_oIntegrationObject = null;
        private SharedLibrary m_oSharedLibrary = null;

        /// <summary>
        /// Every setting is null-checked before ToString. Absent keys keep the empty default; the
        /// FTP connection string then stays empty, while the others fall back to a fixed value or
        /// to BraberenConnectionString.
        /// </summary>
        public override void Initialize(IntegrationConfiguration config, IntegrationObject integrationObject)
        {
            m_oIntegrationConfig = config;
            m_oIntegrationObject = integrationObject;

            m_oSharedLibrary = new SharedLibrary();

            if (config.ConfigSettings["FENMEROConnectionString"] != null)
            {
                m_sFENMEROConnectionString = config.ConfigSettings["FENMEROConnectionString"].ToString();
            }

            // The fallback connection string is used only when FENMEROConnectionString is missing or
            // empty.
            if (m_sFENMEROConnectionString.Length == 0 && config.ConfigSettings["BraberenConnectionString"] != null)
            {
                m_sFENMEROConnectionString = config.ConfigSettings["BraberenConnectionString"].ToString();
            }

            if (config.ConfigSettings["InitialOrderFTPConnectionString"] != null)
            {
                m_sFTPConnectionString = config.ConfigSettings["InitialOrderFTPConnectionString"].ToString();
            }

            if (config.ConfigSettings["ClientsTokenField"] != null)
            {
                m_sClientsTokenField = config.ConfigSettings["ClientsTokenField"].ToString();
            }

            if (m_sClientsTokenField.Length <= 0)
            {
                m_sClientsTokenField = "ExtraField6";
            }

            // Doubles closing brackets and wraps the name in brackets; for example, Extra]6
            // becomes [Extra]]6].
            m_sClientsTokenField = "[" + m_sClientsTokenField.Replace("]", "]]") + "]";

            if (config.ConfigSettings["TokensForJalnenexIntegration"] != null)
            {
                m_sTokensForJalnenexIntegration = config.ConfigSettings["TokensForJalnenexIntegration"].ToString();
            }

            if (m_sTokensForJalnenexIntegration.Length <= 0)
            {
                m_sTokensForJalnenexIntegration = "Jalnenex";
            }

            // Doubles embedded apostrophes and quotes each comma-separated token; with the next
            // line, A,B becomes 'A','B', and spaces after commas stay inside the literals.
            m_sTokensForJalnenexIntegration = m_sTokensForJalnenexIntegration.Replace("'", "''").Replace(",", "','");
            m_sTokensForJalnenexIntegration = "'" + m_sTokensForJalnenexIntegration + "'";

            // The result always ends in JalnenexIntegrationTemp and a separator; a separator is
            // inserted after WorkingPath only when it lacks one.
            m_sTempFilesPath = m_oIntegrationObject.WorkingPath;

            if (!m_sTempFilesPath.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                m_sTempFilesPath += Path.DirectorySeparatorChar;
            }

            m_sTempFilesPath += "JalnenexIntegrationTemp" + Path.DirectorySeparatorChar;

            // The folder is created during setup, so the per-quote FileStream never has to create
            // it.
            if (!Directory.Exists(m_sTempFilesPath))
            {
                Directory.CreateDirectory(m_sTempFilesPath);
            }

            // Checked after the folder exists; a zero lock ID throws out of Initialize.
            m_iLockID = integrationObject.LockID;

            if (m_iLockID == 0)
            {
                throw new Exception("ERROR - LOCKID not specified; it must be set in the config file for this object");
            }

        }

        public override bool Run()
        {
            bool bSuccess = true;

            if (!StopRunningRequested)
            {
                bSuccess = ProcessPendingDealerIntegrationQuotes();
            }

            return bSuccess;
        }

        /// <summary>
        /// Returns false if loading failed, if either named table is absent, or if any quote fails.
        /// Each failure is recorded and the next quote is still processed.
        /// </summary>
        private bool ProcessPendingDealerIntegrationQuotes()
        {
            bool bRetVal = true;

            DataSet ds = GetPendingDealerIntegrationQuotes();

            if (ds == null || ds.Tables["Quotes"] == null || ds.Tables["Lines"] == null)
            {
                bRetVal = false;
            }
            else
            {
                string sQuoteID, sXMLFile, sErrorMsg, sErrorMsg2, sErrorMsg3;
                DataRow[] drExtraLines;

                //for each quote, send the data jalnenex
                foreach (DataRow drQuote in ds.Tables["Quotes"].Rows)
                {
                    // Reset per quote so a stale exception from an earlier quote is not passed to
                    // SetErrorOnQuote.
                    m_eError = null;

                    sQuoteID = "";

                    if (drQuote["QuoteID"] != DBNull.Value)
                    {
                        sQuoteID = drQuote["QuoteID"].ToString();
                    }

                    // Picks this quote's rows from the Lines table with a DataTable filter
                    // expression, with the ID inside single quotes. The Quotes query has no
                    // line-item join, so a quote without items gets an empty array and still
                    // produces a file with an empty Line element and zero totals.
                    drExtraLines = ds.Tables["Lines"].Select("QuoteID = '" + sQuoteID + "'");

                    sXMLFile = GenerateJalnenexXMLFile(drQuote, drExtraLines);

                    if (sXMLFile.Length <= 0)
                    {
                        bRetVal = false;
                        sErrorMsg = "Error generating initial order integration file for QuoteID " + sQuoteID;
                        m_oSharedLibrary.SetErrorOnQuote(sQuoteID, m_sFENMEROConnectionString, sErrorMsg, m_eError);
                    }
                    else
                    {
                        // The status update runs only after a successful upload; on either failure
                        // the library's Error becomes m_eError and is recorded on the quote.
                        if (m_oSharedLibrary.SendFileToFTP(sXMLFile, m_sFTPConnectionString))
                        {
                            if (!m_oSharedLibrary.UpdateQuoteDealerIntegrationStatus(sQuoteID, "1", m_sFENMEROConnectionString))
                            {
                                bRetVal = false;
                                m_eError = m_oSharedLibrary.Error;
                                sErrorMsg2 = "Error updating the Dealer Integration status for QuoteID " + sQuoteID;
                                m_oSharedLibrary.SetErrorOnQuote(sQuoteID, m_sFENMEROConnectionString, sErrorMsg2, m_eError);
                            }
                        }
                        else
                        {
                            bRetVal = false;
                            m_eError = m_oSharedLibrary.Error;
                            sErrorMsg3 = "Error sending the initial order integration file for QuoteID " + sQuoteID;
                            m_oSharedLibrary.SetErrorOnQuote(sQuoteID, m_sFENMEROConnectionString, sErrorMsg3, m_eError);
                        }
                    }
                }

            }

            return bRetVal;
        }

        /// <summary>
        /// Returns the full path of the file built from the quote and its line rows, or an empty
        /// string with the exception in m_eError. The XML is built in a StringBuilder and copied to
        /// the file in one write after the root closes. An exception midway therefore leaves an
        /// empty file, since FileMode.Create has already created or truncated it.
        /// </summary>
        private string GenerateJalnenexXMLFile(DataRow quoteRow, DataRow[] lines)
        {
            string sJalnenexXMLFullPath = "";
            FileStream oFileStream = null;
            StreamWriter oStreamWriter = null;

            try
            {
                string sQuoteNumber = "";

                if (quoteRow["QuoteNumber"] != DBNull.Value)
                {
                    sQuoteNumber = quoteRow["QuoteNumber"].ToString();
                }

                // For example, quote number 1042 gives the temp path plus CST_ORD_1042.XML; a null
                // quote number gives CST_ORD_.XML, and an existing file of that name is
                // overwritten.
                sJalnenexXMLFullPath = m_sTempFilesPath + "CST_ORD_" + sQuoteNumber + ".XML";

                oFileStream = new FileStream(sJalnenexXMLFullPath, System.IO.FileMode.Create);
                oStreamWriter = new StreamWriter(oFileStream);

                //start out with the <CST_ORD> element
                StringBuilder sbXML = new StringBuilder();
                XmlWriter xw = XmlWriter.Create(sbXML, TormeVex.XmlSettingHelper.GetSettings());

                xw.WriteStartElement("CST_ORD");

                xw.WriteStartElement("Head");

                // custNo and shipToNo come from the client's and the ship-to record's
                // IntegrationID; the left joins leave shipToNo empty when the quote has no
                // matching shipping address.
                xw.WriteStartElement("Customer");

                xw.WriteStartElement("custNo");
                string sCustomerNumber = "";

                if (quoteRow["CustomerNumber"] != DBNull.Value)
                {
                    sCustomerNumber = quoteRow["CustomerNumber"].ToString();
                }

                xw.WriteString(sCustomerNumber);
                xw.WriteEndElement();

                xw.WriteStartElement("shipToNo");
                string sShipToNumber = "";

                if (quoteRow["ShipToNumber"] != DBNull.Value)
                {
                    sShipToNumber = quoteRow["ShipToNumber"].ToString();
                }

                xw.WriteString(sShipToNumber);
                xw.WriteEndElement();

                xw.WriteEndElement(); //finish the <Customer> element

                xw.WriteStartElement("Order");

                xw.WriteStartElement("buyer");
                xw.WriteEndElement();

                xw.WriteStartElement("transType");
                xw.WriteString("QU");
                xw.WriteEndElement();

                xw.WriteStartElement("whse");
                string sWhse = "";

                if (quoteRow["BranchNumber"] != DBNull.Value)
                {
                    sWhse = quoteRow["BranchNumber"].ToString();
                }

                xw.WriteString(sWhse);
                xw.WriteEndElement();

                xw.WriteStartElement("orderNo");
                xw.WriteString(sQuoteNumber);
                xw.WriteEndElement();

                // user1 carries the quote user's e-mail and user2 the dealer PO number; user3,
                // user4 and PlantCode are written empty.
                xw.WriteStartElement("user1");
                string sEMail = "";

                if (quoteRow["Email"] != DBNull.Value)
                {
                    sEMail = quoteRow["Email"].ToString();
                }

                xw.WriteString(sEMail);
                xw.WriteEndElement();

                xw.WriteStartElement("user2");
                string sCustomerPONumber = "";

                if (quoteRow["DealerPONumber"] != DBNull.Value)
                {
                    sCustomerPONumber = quoteRow["DealerPONumber"].ToString();
                }

                xw.WriteString(sCustomerPONumber);
                xw.WriteEndElement();

                xw.WriteStartElement("user3");
                xw.WriteEndElement();

                xw.WriteStartElement("user4");
                xw.WriteEndElement();

                xw.WriteStartElement("PlantCode");
                xw.WriteEndElement();

                xw.WriteEndElement(); //finish the <Order> element

                xw.WriteEndElement(); //finish the <Head> element


                // Line wraps one Item per element of lines; the counters below feed the Total
                // element written after the loop.
                xw.WriteStartElement("Line");


                int iTotalLines = 0;
                double dTotalQty = 0.0;
                decimal dTotalPrice = 0;

                foreach (DataRow drLine in lines)
                {
                    iTotalLines++;

                    //<Item>
                    xw.WriteStartElement("Item");

                    xw.WriteStartElement("lineIden");
                    string sLIMLineNumber = "";

                    if (drLine["LIMLineNumber"] != DBNull.Value)
                    {
                        sLIMLineNumber = drLine["LIMLineNumber"].ToString();
                    }

                    string sLILineNumber = "";

                    if (drLine["LILineNumber"] != DBNull.Value)
                    {
                        sLILineNumber = drLine["LILineNumber"].ToString();
                    }

                    int iLine = 0;
                    int iItem = 0;
                    
                    int.TryParse(sLIMLineNumber, out iLine);
                    int.TryParse(sLILineNumber, out iItem);

                    int iLineIDen = (iLine * 100) + iItem;

                    xw.WriteString(iLineIDen.ToString());
                    xw.WriteEndElement();

                    // The units, the seller product code and the empty desc are the same for every
                    // item.
                    xw.WriteStartElement("qtyUOM");
                    xw.WriteString("EA");
                    xw.WriteEndElement();

                    xw.WriteStartElement("specPriceUOM");
                    xw.WriteString("EA");
                    xw.WriteEndElement();

                    xw.WriteStartElement("sellerProd");
                    xw.WriteString("C-WINDOW");
                    xw.WriteEndElement();

                    xw.WriteStartElement("desc");
                    xw.WriteEndElement();

                    xw.WriteStartElement("qtyOrd");
                    string sQuantity = "";

                    if (drLine["Quantity"] != DBNull.Value)
                    {
                        sQuantity = drLine["Quantity"].ToString();
                    }

                    // Quantity is written as raw text from the row and is added to the total only
                    // when it parses as a double under the current culture. An unparsed quantity
                    // leaves dQuantity at 0 for the price total below.
                    double dQuantity = 0;

                    if (double.TryParse(sQuantity, out dQuantity))
                    {
                        dTotalQty += dQuantity;
                    }

                    xw.WriteString(sQuantity);
                    xw.WriteEndElement();



                    xw.WriteStartElement("unitCost");
                    string sCustomerPrice = "";

                    if (drLine["CustomerPrice"] != DBNull.Value)
                    {
                        sCustomerPrice = drLine["CustomerPrice"].ToString();
                    }

                    decimal dCustomerPrice = 0;

                    // Adds price times quantity to the invoice total; quantity 2 and price 10.5
                    // add 21.0. An unparsable price adds nothing, but its raw text is still
                    // written as unitCost.
                    if (decimal.TryParse(sCustomerPrice, out dCustomerPrice))
                    {
                        dTotalPrice += dCustomerPrice * (decimal)dQuantity;
                    }

                    xw.WriteString(sCustomerPrice);

                    xw.WriteEndElement();


                    xw.WriteStartElement("lineComment");
                    string sDescription = "";

                    if (drLine["DescriptionComp"] != DBNull.Value)
                    {
                        // The column is cast to byte[], so a value of another type throws
                        // InvalidCastException and fails the file; the bytes go to
                        // TormeVex.Zip.UnZipData, whose string becomes lineComment.
                        sDescription = TormeVex.Zip.UnZipData((byte[])drLine["DescriptionComp"]);
                    }

                    xw.WriteString(sDescription);

                    xw.WriteEndElement();


                    xw.WriteStartElement("user1");
                    xw.WriteEndElement();

                    xw.WriteStartElement("user2");
                    xw.WriteEndElement();

                    xw.WriteStartElement("user3");
                    xw.WriteEndElement();

                    xw.WriteStartElement("user4");
                    xw.WriteEndElement();

                    xw.WriteStartElement("user5");
                    xw.WriteEndElement();

                    xw.WriteStartElement("user6");
                    xw.WriteEndElement();


                    // user7 carries the dealer price as raw text and is not part of any total.
                    xw.WriteStartElement("user7");
                    string sDealerPrice = "";

                    if (drLine["DealerPrice"] != DBNull.Value)
                    {
                        sDealerPrice = drLine["DealerPrice"].ToString();
                    }

                    xw.WriteString(sDealerPrice);
                    xw.WriteEndElement();

                    xw.WriteEndElement(); //finish the <Item> element

                }

                xw.WriteEndElement(); //finish the "Line" element

                // totlines counts the rows passed in rather than a database value; totInvAmt and
                // totQtyOrd use ToString with the current culture.
                xw.WriteStartElement("Total");

                xw.WriteStartElement("totlines");
                xw.WriteString(iTotalLines.ToString());
                xw.WriteEndElement();

                xw.WriteStartElement("totInvAmt");
                xw.WriteString(dTotalPrice.ToString());
                xw.WriteEndElement();

                xw.WriteStartElement("totQtyOrd");
                xw.WriteString(dTotalQty.ToString());
                xw.WriteEndElement();

                xw.WriteEndElement(); //finish the "Total" element 

                // Closes CST_ORD; Flush and Close put all output into sbXML before it is read.
                xw.WriteEndElement();
                xw.Flush();
                xw.Close();

                //and write the file to disk
                oStreamWriter.WriteLine(sbXML.ToString());

            }
            catch (Exception err)
            {
                sJalnenexXMLFullPath = "";
                m_eError = err;
            }
            finally
            {
                // Flushing the StreamWriter before closing the FileStream pushes buffered text
                // into the stream; this runs on success and on failure.
                if (oStreamWriter != null)
                {
                    oStreamWriter.Flush();
                }

                if (oFileStream != null)
                {
                    //closing the filestream will flush the bytes to the disk 
                    oFileStream.Close();
                }
            }

            return sJalnenexXMLFullPath;
        }

        /// <summary>
        /// Returns a list of all quotes that have a status of 'Retail Sale' and whose
        /// ERP integration status is blank
        /// </summary>
        private DataSet GetPendingDealerIntegrationQuotes()
        {
            // Sends one batch of two SELECTs and returns a DataSet whose tables are renamed Quotes
            // and Lines. Any exception except OutOfMemoryException gives null with m_eError set;
            // that one is rethrown.
            string sSQL = "";
            SqlConnection oSqlConn = null;
            SqlCommand oSqlComm = null;
            SqlDataAdapter oSqlDa = null;
            DataSet ds = new DataSet();

            try
            {
                StringBuilder sbSQL = new StringBuilder();
                sbSQL.AppendLine("SELECT Q.QuoteID, ");
                sbSQL.AppendLine(" C.IntegrationID AS CustomerNumber, ");
                sbSQL.AppendLine(" CSA.IntegrationID AS ShipToNumber, ");
                sbSQL.AppendLine(" Q.QuoteNumber, ");
                sbSQL.AppendLine(" C.ExtraField7 AS BranchNumber, ");
                sbSQL.AppendLine(" U.Email, ");
                sbSQL.AppendLine(" Q.DealerPONumber ");
                // Only Clients is an inner join, so missing shipping address or user rows leave
                // ShipToNumber or Email NULL rather than dropping the quote.
                sbSQL.AppendLine("FROM Quotes Q WITH (NOLOCK) ");
                sbSQL.AppendLine("INNER JOIN Clients C WITH (NOLOCK) ON C.ClientID = Q.ClientID ");
                sbSQL.AppendLine("LEFT OUTER JOIN QuoteShippingAddress QSA WITH (NOLOCK) ON QSA.QuoteID = Q.QuoteID ");
                sbSQL.AppendLine("LEFT OUTER JOIN ClientsShipAddresses CSA WITH (NOLOCK) ON CSA.ID = QSA.ClientShippingRecordID ");
                sbSQL.AppendLine("LEFT OUTER JOIN Users U WITH (NOLOCK) ON U.UserID = Q.UserID ");
                // The enum value is cast to int and inlined as a number. Both queries apply the
                // same status, client token and Field5 filters, with ISNULL treating a NULL Field5
                // as empty, and rows are later matched by QuoteID.
                sbSQL.AppendLine("WHERE Q.Status = " + ((int) TormeVex.Quotation.QuoteStatus.RetailSale).ToString() + " ");
                sbSQL.AppendLine("  AND C." + m_sClientsTokenField + " in (" + m_sTokensForJalnenexIntegration + ") ");
                sbSQL.AppendLine("  AND ISNULL(Q.Field5, '') = ''");
                sbSQL.AppendLine("ORDER BY Q.QuoteNumber ");

                sbSQL.AppendLine("");

                sbSQL.AppendLine("SELECT Q.QuoteID, ");
                sbSQL.AppendLine(" Q.QuoteNumber, ");
                sbSQL.AppendLine(" LIM.LineNumber AS LIMLineNumber, ");
                sbSQL.AppendLine(" LI.LineNumber AS LILineNumber, ");
                sbSQL.AppendLine(" LI.DescriptionComp, ");
                sbSQL.AppendLine(" LI.Quantity, ");
                sbSQL.AppendLine(" LI.CustomerPrice, ");
                sbSQL.AppendLine(" LI.DealerPrice ");
                sbSQL.AppendLine("FROM Quotes Q WITH (NOLOCK) ");
                sbSQL.AppendLine("INNER JOIN Clients C WITH (NOLOCK) ON C.ClientID = Q.ClientID ");
                sbSQL.AppendLine("INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.QuoteID = Q.QuoteID ");
                sbSQL.AppendLine("INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID ");
                sbSQL.AppendLine("WHERE Q.Status = " + ((int)TormeVex.Quotation.QuoteStatus.RetailSale).ToString() + " ");
                sbSQL.AppendLine("  AND C." + m_sClientsTokenField + " in (" + m_sTokensForJalnenexIntegration + ") ");
                sbSQL.AppendLine("  AND ISNULL(Q.Field5, '') = ''");
                sbSQL.AppendLine("ORDER BY Q.QuoteNumber, LIM.LineNumber, LI.LineNumber ");

                sSQL = sbSQL.ToString();

                oSqlConn = m_oSharedLibrary.GetSQLConnection(m_sFENMEROConnectionString);

                oSqlComm = new SqlCommand(sSQL, oSqlConn);
                oSqlComm.CommandType = CommandType.Text;

                oSqlDa = new SqlDataAdapter(oSqlComm);

                // Fill opens the connection if it is closed and adds one table per result set,
                // named Table and Table1 by default.
                oSqlDa.Fill(ds);

                // Renamed so the caller can look tables up by name; if fewer than two result sets
                // come back, Tables[1] throws and the catch returns null.
                ds.Tables[0].TableName = "Quotes";
                ds.Tables[1].TableName = "Lines";
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (Exception err)
            {
                ds = null;
                m_eError = err;
            }
            finally
            {
                if (oSqlConn != null)
                {
                    oSqlConn.Close();
                }
            }

            return ds;
        }

    }
}
