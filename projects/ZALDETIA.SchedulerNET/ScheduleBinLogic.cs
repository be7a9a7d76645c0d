/*
 * Implements IBinLogic by handing assembly IDs or a batch number to a fixed stored procedure that
 * runs inside a SQL transaction. Initialize must come first: it loads settings through FensaZa,
 * sets the connection string, procedure name and bins-per-cart, and starts a new run GUID. The
 * list overloads reduce their inputs to integer IDs and share one call that passes them as a
 * table-valued parameter, while CreateBinsBackground sends a batch number. Steps write event rows
 * tagged with the run GUID. Procedure failures are rolled back, logged, emailed and rethrown
 * wrapped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    public class ScheduleBinLogic : IBinLogic
    {
        #region Class Fields

        private BaseDataAccess m_oDataAccess;
        private SchedulerConfiguration m_oConfig;
        private int m_iBinsPerCart;
        private int m_iStartingBinNumber;
        private int m_iStartingCartNumber;
        //Added to write to kolbelogic table
        public Guid m_transactionID = new Guid();
        /// <summary>
        /// Set by Initialize from the settings file; CreateBinsBackground does nothing and returns
        /// false while it is null or empty.
        /// </summary>
        private string m_sMilenixConnection;
        /// <summary>
        /// Procedure name, fixed by both Initialize overloads.
        /// </summary>
        private string m_sMilenixSproc;
        private bool m_bDebug = false;

        #endregion

        /// <summary>
        /// A null list throws NullReferenceException at Count, before the null check in the int
        /// overload is reached. Each tag contributes its SequenceID in list order.
        /// </summary>
        public bool CreateBins(List<IViewTag> viewItems)
        {
            WriteDebugLog("CreateBins", "========== ROUTINE START ==========");
            WriteDebugLog("CreateBins", "viewItems.Count = " + viewItems.Count.ToString());
            WriteDebugLog("CreateBins", "");
            return CreateBins(viewItems.ConvertAll(x => x.SequenceID));
        }

        /// <summary>
        /// Returns false without touching the database when the list is null or empty, and true
        /// only after the commit succeeds.
        /// </summary>
        public bool CreateBins(List<int> sequenceIDs)
        {
            bool result = false;
            try
            {
                if (sequenceIDs != null && sequenceIDs.Count > 0)
                {
                    // Create the tvp for the parameter
                    System.Data.DataTable ids = new System.Data.DataTable("AssemblyInstanceIDs");
                    // One row per ID, with duplicates kept.
                    ids.Columns.Add("ID", typeof(int));
                    foreach (int instId in sequenceIDs)
                    {
                        ids.Rows.Add(instId);
                    }
                    var strArr = sequenceIDs.Select(i => i.ToString()).ToArray();
                    // Only for the debug log: [5, 7, 9] becomes "5, 7, 9".
                    string csvIDs = string.Join(", ", strArr);
                    using (System.Data.SqlClient.SqlConnection myConn = new System.Data.SqlClient.SqlConnection(m_sMilenixConnection))
                    {
                        myConn.Open();
                        using (System.Data.SqlClient.SqlTransaction queryTransaction = myConn.BeginTransaction())
                        {
                            try
                            {
                                System.Data.SqlClient.SqlCommand queryCommand = myConn.CreateCommand();
                                queryCommand.CommandType = System.Data.CommandType.StoredProcedure;
                                queryCommand.Transaction = queryTransaction;
                                queryCommand.Connection = myConn;
                                queryCommand.CommandTimeout = 300;
                                queryCommand.CommandText = m_sMilenixSproc;
                                // This path sends an empty @BatchID and puts the IDs in the table
                                // parameter below, whereas CreateBinsBackground sends the parsed
                                // batch number.
                                queryCommand.Parameters.AddWithValue("@BatchID", "");
                                queryCommand.Parameters.AddWithValue("@MaxBin", this.m_iBinsPerCart);

                                // Add the tvp parameter
                                System.Data.SqlClient.SqlParameter tvpParam = new System.Data.SqlClient.SqlParameter();
                                tvpParam.ParameterName = "@AssemblyInstanceIDs";
                                // The Structured type makes SqlClient send the DataTable as a
                                // table-valued parameter, so its column layout must match the
                                // table type the procedure declares.
                                tvpParam.SqlDbType = System.Data.SqlDbType.Structured;
                                tvpParam.Value = ids;
                                queryCommand.Parameters.Add(tvpParam);

                                WriteDebugLog("CreateBins", "Execute Stored Procedure = " + m_sMilenixSproc);
                                WriteDebugLog("CreateBins", "@AssemblyInstanceIDs = " + sequenceIDs.Count.ToString() + " rows. {" + csvIDs + "}");
                                // The value logged under this label is m_iBinsPerCart, the same
                                // number sent as @MaxBin.
                                WriteDebugLog("CreateBins", "Schedule ID = " + m_iBinsPerCart);
                                queryCommand.ExecuteNonQuery();

                                // The commit comes before result is set, so true means the
                                // procedure's changes were committed.
                                queryTransaction.Commit();
                                myConn.Close();
                                result = true;
                            }
                            catch (Exception e)
                            {
                                WriteExceptionLog(e);
                                // Rollback undoes any partial work of the procedure before the
                                // error is reported.
                                queryTransaction.Rollback();
                                // If sending the email throws, the outer handler receives that
                                // exception instead of the wrapped one below.
                                FensaZa.SendErrorEmail(string.Format("Error on call to stored procedure {0} in method FensaZa.CreateBins(List<int> sequenceIDs)", m_sMilenixSproc), e.ToString());
                                // The outer handler catches this wrapper again, so one failure
                                // writes the log twice, sends two emails and reaches the caller
                                // nested two levels deep.
                                throw new Exception("Error on call to stored procedure " + m_sMilenixSproc + " in method CreateBins(List<int> sequenceIDs)", e);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteExceptionLog(e);
                FensaZa.SendErrorEmail("Error in method FensaZa.CreateBins(List<int> sequenceIDs)", e.ToString());
                throw new Exception("Error in method CreateBins(List<int> sequenceIDs).", e);
            }
            return result;
        }

        public bool CreateBinsBackground(string batchID)
        {
            int iBatchId; //BatchID in TAGLink
            // Non-numeric input maps to -1: "42" gives 42 and "abc" gives -1. A literal "-1" is
            // treated the same way, and the method then returns false without any database call.
            iBatchId = int.TryParse(batchID, out iBatchId) ? iBatchId : -1;
            // Passing the batch number as refInt stores it as @RefInt on each event row; for -1
            // that parameter is omitted.
            WriteDebugLog("CreateBinsBackground", "========== ROUTINE START ==========", iBatchId);
            WriteDebugLog("CreateBinsBackground", "batchID = " + batchID, iBatchId);
            WriteDebugLog("CreateBinsBackground", "", iBatchId);
            bool result = false;
            try
            {
                if (iBatchId != -1)
                {
                    WriteDebugLog("CreateBinsBackground", "m_sMilenixConnection = " + MaskConnectionString(m_sMilenixConnection), iBatchId);
                    if (!String.IsNullOrEmpty(m_sMilenixConnection))
                    {
                        using (System.Data.SqlClient.SqlConnection myConn = new System.Data.SqlClient.SqlConnection(m_sMilenixConnection))
                        {
                            myConn.Open();
                            using (System.Data.SqlClient.SqlTransaction queryTransaction = myConn.BeginTransaction())
                            {
                                try
                                {
                                    System.Data.SqlClient.SqlCommand queryCommand = myConn.CreateCommand();
                                    queryCommand.CommandType = System.Data.CommandType.StoredProcedure;
                                    queryCommand.Transaction = queryTransaction;
                                    queryCommand.Connection = myConn;
                                    queryCommand.CommandTimeout = 300;
                                    queryCommand.CommandText = m_sMilenixSproc;
                                    // Here @BatchID carries the parsed number instead of an empty
                                    // string.
                                    queryCommand.Parameters.AddWithValue("@BatchID", iBatchId);
                                    queryCommand.Parameters.AddWithValue("@MaxBin", this.m_iBinsPerCart);

                                    // Add the tvp parameter
                                    System.Data.SqlClient.SqlParameter tvpParam = new System.Data.SqlClient.SqlParameter();
                                    tvpParam.ParameterName = "@AssemblyInstanceIDs";
                                    tvpParam.SqlDbType = System.Data.SqlDbType.Structured;
                                    queryCommand.Parameters.Add(tvpParam);

                                    WriteDebugLog("CreateBinsBackground", "Execute Stored Procedure = " + m_sMilenixSproc, iBatchId);
                                    WriteDebugLog("CreateBinsBackground", "@BatchID = " + iBatchId, iBatchId);
                                    WriteDebugLog("CreateBinsBackground", "Schedule ID = " + m_iBinsPerCart, iBatchId);
                                    queryCommand.ExecuteNonQuery();

                                    queryTransaction.Commit();
                                    myConn.Close();
                                    result = true;
                                }
                                catch (Exception e)
                                {
                                    WriteExceptionLog(e);
                                    queryTransaction.Rollback();
                                    FensaZa.SendErrorEmail(string.Format("Error on call to stored procedure {0} in method FensaZa.CreateBinsBackground(string batchID)", m_sMilenixSproc), e.ToString());
                                    // As in CreateBins, the outer handler catches this wrapper
                                    // again, logging and emailing a second time.
                                    throw new Exception("Error on call to stored procedure " + m_sMilenixSproc + " in method CreateBinsBackground(string batchID)", e);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteExceptionLog(e);
                FensaZa.SendErrorEmail("Error in method FensaZa.CreateBinsBackground(string batchID)", e.ToString());
                throw new Exception("Error in method CreateBinsBackground(string batchID).", e);
            }
            return result;
        }

        public bool CreateBinsPMS(List<AssemblySequence> viewItems)
        {
            WriteDebugLog("CreateBinsPMS", "========== ROUTINE START ==========");
            WriteDebugLog("CreateBinsPMS", "");
            // Uses each AssemblySequenceID, so the result and exceptions are those of the int
            // overload.
            return CreateBins(viewItems.ConvertAll(x => x.AssemblySequenceID));
        }


        /// <summary>
        /// Walks the InnerException chain recursively, one line per message, outermost first; a
        /// CreateBins failure yields both wrapper messages, then the original.
        /// </summary>
        public void GetAllExceptionMessages(Exception e, System.Text.StringBuilder output)
        {
            output.AppendLine(e.Message);
            if (e.InnerException != null)
                GetAllExceptionMessages(e.InnerException, output);
            
        }
        /// <summary>
        /// A null exception yields an empty string. Otherwise the output holds a blank line, the
        /// current time, all chained messages and only the outermost exception's stack trace.
        /// </summary>
        public string GetFormattedExceptionDataForLog(Exception e)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            if (e != null)
            {
                sb = sb.AppendLine().AppendLine(DateTime.Now.ToString());
                sb.AppendLine("Message:");
                GetAllExceptionMessages(e, sb);
                sb = sb.AppendLine()
                    .AppendLine("Stack Trace:");
                sb.AppendLine(e.StackTrace);
            }
            return sb.ToString();
        }

        public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config)
        {
            // A new GUID is created per Initialize so that all event rows from one run share a
            // RefID. Until Initialize runs, the GUID is empty and WriteMilenixEvents omits @RefID.
            m_transactionID = Guid.NewGuid();
            m_oConfig = config;
            m_oDataAccess = dataAccess;

            // A null config throws here, after the GUID has already been replaced.
            m_iBinsPerCart = config.BinsPerCart;
            m_iStartingBinNumber = config.StartingBinNumber;
            m_iStartingCartNumber = config.StartingCartNumber;
            m_sMilenixSproc = "FENMERO.BINLOGIC_Process-Schedule";
            // loadConfig must run before the next two calls, which read the settings it parses. A
            // missing or malformed settings document stops Initialize here with an exception.
            FensaZa.loadConfig();
            m_bDebug = FensaZa.getDebugFlag();
            m_sMilenixConnection = FensaZa.getMilenixConnectionString();

            WriteDebugLog("Initialize", "========== ROUTINE START ==========");
            WriteDebugLog("Initialize", "");
            WriteDebugLog("Initialize", "m_sMilenixConnection = " + MaskConnectionString(m_sMilenixConnection));
        }

        /// <summary>
        /// Unlike the other overload, the passed connection string is only logged in masked form.
        /// The database connection still comes from the settings file, and m_oConfig is left
        /// unchanged.
        /// </summary>
        public void Initialize(string calnovioConnection, int binsPerCart, int startingBinNumber, int startingCartNumber, BaseDataAccess oDataAccess)
        {
            m_transactionID = Guid.NewGuid();
            m_oDataAccess = oDataAccess;
            m_iBinsPerCart = binsPerCart;
            m_iStartingBinNumber = startingBinNumber;
            m_iStartingCartNumber = startingCartNumber;
            m_sMilenixSproc = "FENMERO.BINLOGIC_Process-Schedule";
            FensaZa.loadConfig();
            m_bDebug = FensaZa.getDebugFlag();
            m_sMilenixConnection = FensaZa.getMilenixConnectionString();

            WriteDebugLog("Initialize2", "========== ROUTINE START ==========");
            WriteDebugLog("Initialize2", "calnovioConnection = " + MaskConnectionString(calnovioConnection));
            WriteDebugLog("Initialize2", "binsPerCart = " + binsPerCart);
            WriteDebugLog("Initialize2", "startingBinNumber = " + startingBinNumber);
            WriteDebugLog("Initialize2", "startingCartNumber = " + startingCartNumber);
            WriteDebugLog("Initialize2", "");
            WriteDebugLog("Initialize2", "m_sMilenixConnection = " + MaskConnectionString(m_sMilenixConnection));
        }

        /// <summary>
        /// Parses with SqlConnectionStringBuilder and replaces a non-empty password with asterisks.
        /// The output uses the builder's canonical keywords, so "Server=S;uid=u;Password=p" becomes
        /// "Data Source=S;User ID=u;Password=*****". Null or empty input is returned as is.
        /// </summary>
        private static string MaskConnectionString(string connection)
        {
            if (string.IsNullOrEmpty(connection)) return connection;
            try
            {
                System.Data.SqlClient.SqlConnectionStringBuilder builder = new System.Data.SqlClient.SqlConnectionStringBuilder(connection);
                if (!string.IsNullOrEmpty(builder.Password)) builder.Password = "*****";
                return builder.ConnectionString;
            }
            catch (Exception)
            {
                // An unparsable string is not echoed, so a malformed value cannot put its password
                // into the log.
                return "(connection string hidden)";
            }
        }

        /// <summary>
        /// Writes the full exception text first as an event row tagged with the run GUID, then as
        /// an Error entry in the Windows log. All exceptions are swallowed, so logging never
        /// replaces the error being reported.
        /// </summary>
        public void WriteExceptionLog(Exception e)
        {
            //  Force ERROR type log.
            try
            {
                FensaZa.WriteMilenixEvents(e.ToString(), m_transactionID);
                FensaZa.WriteEventLog(e.ToString(), System.Diagnostics.EventLogEntryType.Error);
            }
            catch { }
        }
        public void WriteDebugLog(string functionName, string messageText)
        {
            // -1 means no reference number, and WriteMilenixEvents then omits @RefInt.
            WriteDebugLog(functionName, messageText, -1);
        }
        /// <summary>
        /// functionName goes in as the event's reference string and refInt as its reference number.
        /// A failure is routed to WriteExceptionLog, which swallows its own errors, so debug
        /// logging does not throw to the caller.
        /// </summary>
        public void WriteDebugLog(string functionName, string messageText, int refInt)
        {
            try
            {
                FensaZa.WriteMilenixEvents(messageText, m_transactionID, functionName, refInt);
                FensaZa.WriteLog("Function Name: " + functionName + "\n" + messageText);
            }
            catch (Exception e)
            {
                WriteExceptionLog(e);
            }
            return;
        }
    }

}
