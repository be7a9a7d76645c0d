/*
 * Finds quotes of the configured clients whose Field5 is '2' and writes one VND_ACK XML file per
 * quote into a temp folder under the working path. It uploads each file with
 * SharedLibrary.SendFileToFTP and then passes status "3" to UpdateQuoteDealerIntegrationStatus.
 * Initialize must run before Run: it fixes the connection strings, the bracket-quoted client
 * column and the quoted token list that the query text embeds, and it creates the temp folder.
 * Failures are held in the inherited m_eError or copied from SharedLibrary.Error and recorded on
 * the quote through SetErrorOnQuote. Each failure turns the overall result false while the loop
 * moves on to the next quote.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Xml;

using WeltaRia;
using TormeVex;

namespace ZALDETIA.EvlaRa
{

    internal class FinalAcknowledgement : BaseProcessingClass
    {
        private string m_sFENMEROConnectionString = "";
        private string m_sFTPConnectionString = "";
        /// <summary>
        /// After Initialize this holds a bracket-quoted column name that GetQuotesThatNeedAck
        /// pastes into its WHERE clause after "C.".
        /// </summary>
        private string m_sClientsTokenField = "";
        /// <summary>
        /// After Initialize this holds a ready-made SQL list of string literals for the IN clause,
        /// not the raw comma-separated setting.
        /// </summary>
        private string m_sTokensForJalnenexIntegration = "";
        private string m_sERPVendorNumber = "";
        /// <summary>
        /// Always ends with a directory separator after Initialize, so file names can be appended
        /// directly.
        /// </summary>
        private string m_sTempFilesPath = "";

        private int m_iLockID = 0;
        private IntegrationConfiguration m_oIntegrationConfig = null;
        private IntegrationObject m_oIntegrationObject = null;
        private SharedLibrary m_oSharedLibrary = null;

        /// <summary>
        /// Every setting is null-checked before ToString, so an absent key keeps the field's empty
        /// default and any fallback that follows applies.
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

            // The FTP connection string has no default; if absent it stays empty and is passed to
            // SendFileToFTP as is.
            if (config.ConfigSettings["FinalAckFTPConnectionString"] != null)
            {
                m_sFTPConnectionString = config.ConfigSettings["FinalAckFTPConnectionString"].ToString();
            }

            if (config.ConfigSettings["ClientsTokenField"] != null)
            {
                m_sClientsTokenField = config.ConfigSettings["ClientsTokenField"].ToString();
            }

            if (m_sClientsTokenField.Length <= 0)
            {
                m_sClientsTokenField = "ExtraField6";
            }

            // Doubles any closing bracket and wraps the name in brackets, so a value such as
            // My]Col becomes [My]]Col] and SQL Server reads it as one identifier.
            m_sClientsTokenField = "[" + m_sClientsTokenField.Replace("]", "]]") + "]";

            if (config.ConfigSettings["TokensForJalnenexIntegration"] != null)
            {
                m_sTokensForJalnenexIntegration = config.ConfigSettings["TokensForJalnenexIntegration"].ToString();
            }

            if (m_sTokensForJalnenexIntegration.Length <= 0)
            {
                m_sTokensForJalnenexIntegration = "Jalnenex";
            }

            // Doubles embedded apostrophes, then turns each comma into a literal boundary; with
            // the next line, A,B becomes 'A','B', X'Y becomes 'X''Y', and A, B becomes 'A',' B'
            // because spaces are kept.
            m_sTokensForJalnenexIntegration = m_sTokensForJalnenexIntegration.Replace("'", "''").Replace(",", "','");
            m_sTokensForJalnenexIntegration = "'" + m_sTokensForJalnenexIntegration + "'";

            if (config.ConfigSettings["ERPVendorNumber"] != null)
            {
                m_sERPVendorNumber = config.ConfigSettings["ERPVendorNumber"].ToString();
            }

            if (m_sERPVendorNumber.Length <= 0)
            {
                m_sERPVendorNumber = "475870";
            }

            // A separator is added after WorkingPath only if it lacks one, so W and W\ both give
            // W\JalnenexIntegrationTemp\ when the separator is a backslash.
            m_sTempFilesPath = m_oIntegrationObject.WorkingPath;

            if (!m_sTempFilesPath.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                m_sTempFilesPath += Path.DirectorySeparatorChar;
            }

            m_sTempFilesPath += "JalnenexIntegrationTemp" + Path.DirectorySeparatorChar;

            // Creates the temp folder up front, so the file writes in GenerateJalnenexXMLFile only
            // fail on a bad quote or an IO error.
            if (!Directory.Exists(m_sTempFilesPath))
            {
                Directory.CreateDirectory(m_sTempFilesPath);
            }

            // The lock ID check comes last, so a zero ID throws only after the temp folder already
            // exists; the exception is not caught here.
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
                bSuccess = SendFinalDealerIntegrationAcks();
            }

            return bSuccess;
        }

        /// <summary>
        /// Returns false when the quote query failed or when any quote failed at file creation,
        /// upload or status update. A failure on one quote does not stop the others, and an empty
        /// result set yields true.
        /// </summary>
        private bool SendFinalDealerIntegrationAcks()
        {
            bool bRetVal = true;

            DataTable dtQuotes = GetQuotesThatNeedAck();

            if (dtQuotes == null)
            {
                bRetVal = false;
            }
            else
            {
                string sQuoteID, sXMLFile, sErrorMsg, sErrorMsg2;

                //for each quote, send the ack file
                foreach (DataRow drQuote in dtQuotes.Rows)
                {
                    // Cleared per quote so an exception left over from an earlier quote is not
                    // attached to this one.
                    m_eError = null;

                    // A null QuoteID leaves an empty string, which is still passed to the file
                    // writer, the status update and the error recorder.
                    sQuoteID = "";

                    if (drQuote["QuoteID"] != DBNull.Value)
                    {
                        sQuoteID = drQuote["QuoteID"].ToString();
                    }

                    sXMLFile = GenerateJalnenexXMLFile(drQuote);

                    // An empty path is the failure signal from GenerateJalnenexXMLFile, whose catch
                    // leaves the exception in m_eError.
                    if (sXMLFile.Length <= 0)
                    {
                        bRetVal = false;
                        sErrorMsg = "Error creating final Ack Integration file for QuoteID " + sQuoteID;
                        m_oSharedLibrary.SetErrorOnQuote(sQuoteID, m_sFENMEROConnectionString, sErrorMsg, m_eError);
                    }
                    else
                    {
                        // The status update is attempted only after SendFileToFTP returns true, so
                        // a failed upload never passes "3" for that quote.
                        if (m_oSharedLibrary.SendFileToFTP(sXMLFile, m_sFTPConnectionString))
                        {
                            if (!m_oSharedLibrary.UpdateQuoteDealerIntegrationStatus(sQuoteID, "3", m_sFENMEROConnectionString))
                            {
                                bRetVal = false;
                                // Copies the library's Error into m_eError so SetErrorOnQuote
                                // receives the cause; the upload failure branch below does the
                                // same.
                                m_eError = m_oSharedLibrary.Error;
                                sErrorMsg2 = "Error updating the Dealer Integration status for QuoteID " + sQuoteID;
                                m_oSharedLibrary.SetErrorOnQuote(sQuoteID, m_sFENMEROConnectionString, sErrorMsg2, m_eError);
                            }
                        }
                        else
                        {
                            bRetVal = false;
                            m_eError = m_oSharedLibrary.Error;
                            sErrorMsg = "Error sending the final ack integration file for QuoteID " + sQuoteID;
                            m_oSharedLibrary.SetErrorOnQuote(sQuoteID, m_sFENMEROConnectionString, sErrorMsg, m_eError);
                        }
                    }
                }

            }

            return bRetVal;
        }

        /// <summary>
        /// Returns the full path of the written file, or an empty string with the exception stored
        /// in m_eError. The XML is composed in memory and written to the file in one call only
        /// after the root element is closed.
        /// </summary>
        private string GenerateJalnenexXMLFile(DataRow quoteRow)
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

                // For example, quote number 1042 gives the temp path plus VND_ACK_1042.XML; a null
                // quote number gives VND_ACK_.XML.
                sJalnenexXMLFullPath = m_sTempFilesPath + "VND_ACK_" + sQuoteNumber + ".XML";

                // FileMode.Create truncates any existing file of that name. The file is opened
                // before the XML is built, so an exception while building leaves an empty file on
                // disk even though the method returns an empty path.
                oFileStream = new FileStream(sJalnenexXMLFullPath, System.IO.FileMode.Create);
                oStreamWriter = new StreamWriter(oFileStream);

                StringBuilder sbXML = new StringBuilder();

                XmlWriter xw = XmlWriter.Create(sbXML, XmlSettingHelper.GetSettings());

                //<VND_ACK>
                xw.WriteStartElement("VND_ACK");

                // Children are written in a fixed order, and missing database values produce empty
                // elements rather than omitted ones.
                xw.WriteStartElement("Head");

                xw.WriteStartElement("partnerId");
                string sPartnerID = "";

                if (quoteRow["PartnerID"] != DBNull.Value)
                {
                    sPartnerID = quoteRow["PartnerID"].ToString();
                }

                xw.WriteString(sPartnerID);
                xw.WriteEndElement();

                xw.WriteStartElement("txnSetPurpose");
                xw.WriteString("00");
                xw.WriteEndElement();

                xw.WriteStartElement("ackType");
                xw.WriteString("AD");
                xw.WriteEndElement();

                xw.WriteStartElement("poNo");
                string sPONumber = "";

                if (quoteRow["PONumber"] != DBNull.Value)
                {
                    sPONumber = quoteRow["PONumber"].ToString();
                }

                xw.WriteString(sPONumber);
                xw.WriteEndElement();

                xw.WriteStartElement("poSuf");
                string sPOSuffix = "";

                if (quoteRow["POSuffix"] != DBNull.Value)
                {
                    sPOSuffix = quoteRow["POSuffix"].ToString();
                }

                xw.WriteString(sPOSuffix);
                xw.WriteEndElement();

                // poDate is always written empty, as are note, coNo, operInit and user1 to user7
                // below.
                xw.WriteStartElement("poDate");
                xw.WriteEndElement();

                xw.WriteStartElement("erpVendNo");
                xw.WriteString(m_sERPVendorNumber);
                xw.WriteEndElement();

                xw.WriteStartElement("expShipDate");
                string sExpectedShipDate = "";

                if (quoteRow["ExpectedShipDate"] != DBNull.Value)
                {
                    // Convert.ToDateTime throws for a value it cannot convert, which lands in the
                    // catch and fails the whole file. The format gives two-digit month, day and
                    // year, and each slash is replaced by the current culture's date separator.
                    DateTime dt = Convert.ToDateTime(quoteRow["ExpectedShipDate"]);
                    sExpectedShipDate = dt.ToString("MM/dd/yy");
                }

                xw.WriteString(sExpectedShipDate);
                xw.WriteEndElement();

                xw.WriteStartElement("whse");
                string sWhse = "";

                if (quoteRow["BranchNumber"] != DBNull.Value)
                {
                    sWhse = quoteRow["BranchNumber"].ToString();
                }

                xw.WriteString(sWhse);
                xw.WriteEndElement();

                xw.WriteStartElement("note");
                xw.WriteEndElement();

                xw.WriteStartElement("coNo");
                xw.WriteEndElement();

                xw.WriteStartElement("operInit");
                xw.WriteEndElement();

                xw.WriteStartElement("vendorOrderNo");
                xw.WriteString(sQuoteNumber);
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

                xw.WriteStartElement("user7");
                xw.WriteEndElement();

                xw.WriteEndElement(); // Finish the "Head" element

                xw.WriteStartElement("Total");

                // totLines and totQtyOrd are the COUNT and SUM computed by the query, written in
                // their ToString form.
                xw.WriteStartElement("totLines");
                string sTotalLines = "";
                
                if (quoteRow["TotalLines"] != DBNull.Value)
                {
                    sTotalLines = quoteRow["TotalLines"].ToString();
                }

                xw.WriteString(sTotalLines);
                xw.WriteEndElement();

                xw.WriteStartElement("totQtyOrd");
                string sTotalQuantity = "";

                if (quoteRow["TotalQuantity"] != DBNull.Value)
                {
                    sTotalQuantity = quoteRow["TotalQuantity"].ToString();
                }

                xw.WriteString(sTotalQuantity);
                xw.WriteEndElement();

                xw.WriteEndElement(); //finish the "Total" element 

                // Closes the VND_ACK root; Flush and Close must come before sbXML.ToString,
                // otherwise buffered output could be missing from the string.
                xw.WriteEndElement();
                xw.Flush();
                xw.Close();

                //and write the file to disk
                oStreamWriter.WriteLine(sbXML.ToString());

            }
            catch (Exception err)
            {
                // Any failure, including file creation or a bad date, clears the path so the
                // caller sees the empty-string failure signal.
                sJalnenexXMLFullPath = "";
                m_eError = err;
            }
            finally
            {
                // The writer is flushed before the FileStream is closed, because closing only the
                // stream would drop text still buffered in the StreamWriter; both steps run on
                // success and on failure.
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
        /// Returns a list of all quotes of the configured clients whose
        /// dealer integration status is '2'
        /// </summary>
        private DataTable GetQuotesThatNeedAck()
        {
            // Returns the grouped rows, an empty table when nothing matches, or null with m_eError
            // set. Any exception other than OutOfMemoryException produces the null; that one is
            // rethrown.
            StringBuilder sbSQL = new StringBuilder();
            SqlConnection oSqlConn = null;
            SqlCommand oSqlComm = null;
            SqlDataAdapter oSqlDa = null;
            DataTable dt = new DataTable();

            try
            {
                sbSQL.AppendLine("SELECT Q.QuoteID, ");
                sbSQL.AppendLine(" Q.Field8 AS PartnerID, ");
                sbSQL.AppendLine(" Q.PONumber, ");
                sbSQL.AppendLine(" Q.QuoteNumber, ");
                sbSQL.AppendLine(" Q.Field7 AS POSuffix, ");
                sbSQL.AppendLine(" Q.ShipDateSmall AS ExpectedShipDate, ");
                sbSQL.AppendLine(" C.ExtraField7 AS BranchNumber, ");
                sbSQL.AppendLine(" TotalQuantity = SUM(LI.Quantity), ");
                sbSQL.AppendLine(" TotalLines = COUNT(1)");
                // The inner joins to LineItemMaster and LineItems drop quotes that have no line
                // items. The rest are grouped to one row per quote, so TotalLines counts line-item
                // rows across all masters; two masters with three items each give 6.
                sbSQL.AppendLine("FROM Quotes Q WITH (NOLOCK) ");
                sbSQL.AppendLine("INNER JOIN Clients C WITH (NOLOCK) ON C.ClientID = Q.ClientID ");
                sbSQL.AppendLine("INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.QuoteID = Q.QuoteID ");
                sbSQL.AppendLine("INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID ");

                // Column and token list arrive already escaped from Initialize; ISNULL makes a
                // NULL Field5 compare as an empty string, so only the exact value '2' matches.
                sbSQL.AppendLine("WHERE C." + m_sClientsTokenField + " in (" + m_sTokensForJalnenexIntegration + ") ");
                sbSQL.AppendLine("  AND ISNULL(Q.Field5, '') = '2'");
                sbSQL.AppendLine("GROUP BY Q.QuoteID, Q.Field8, Q.PONumber, Q.QuoteNumber, Q.Field7, Q.ShipDateSmall, C.ExtraField7 ");
                sbSQL.AppendLine("ORDER BY Q.QuoteNumber ");

                // SqlDataAdapter.Fill opens the connection if it is closed and leaves an already
                // open one open; the finally block closes it either way.
                oSqlConn = m_oSharedLibrary.GetSQLConnection(m_sFENMEROConnectionString);

                oSqlComm = new SqlCommand(sbSQL.ToString(), oSqlConn);
                oSqlComm.CommandType = CommandType.Text;

                oSqlDa = new SqlDataAdapter(oSqlComm);

                oSqlDa.Fill(dt);
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (Exception err)
            {
                // Null makes SendFinalDealerIntegrationAcks skip all quotes and report false.
                dt = null;
                m_eError = err;
            }
            finally
            {
                if (oSqlConn != null)
                {
                    oSqlConn.Close();
                }
            }

            return dt;
        }


    }
}
