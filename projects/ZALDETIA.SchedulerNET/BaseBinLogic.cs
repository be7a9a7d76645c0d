/*
 * Assigns cart and bin numbers to assembly sequences, either item by item in code for PMS work or
 * through a database stored procedure for a background batch. One of the Initialize overloads must
 * run first: it supplies the data-access object, the bins-per-cart limit and the starting bin and
 * cart numbers that seed the running counters. CreateBinsPMS walks the items in order, asks
 * ValidateSequence whether and how to number each one, draws numbers from the counters and writes
 * each assignment through the data-access object. CreateBinsBackground hands the current counter
 * values to the stored procedure instead.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    // This is the base class for BinLogic, contains necessary functions to build non-PMS bins, as well as a structure to start filling in PMS bins

    public partial class BaseBinLogic : IBinLogic
    {
        #region Member Variables

        protected BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Next bin number to hand out; GetNextBinNumber advances it and ResetNumbers returns it to
        /// m_iStartingBinNumber.
        /// </summary>
        protected int m_nBinCounter;
        /// <summary>
        /// Next cart number to hand out; GetNextCart advances it and ResetNumbers returns it to
        /// m_iStartingCartNumber.
        /// </summary>
        protected int m_nCartCounter;
        /// <summary>
        /// Holds the bins-per-cart count; CreateBinsPMS opens a new cart once this many items sit
        /// in the current one.
        /// </summary>
        protected int m_nMaxBinNumber;
        protected int m_iStartingBinNumber;
        protected int m_iStartingCartNumber;
        private string m_sCalnovioConnection;
        private SchedulerConfiguration m_oConfig;

        #endregion

        #region IBinLogic members

        public BaseBinLogic ()
        {
            this.m_oDataAccess = null;
        }

        public virtual void Initialize(BaseDataAccess dataAccess, ZALDETIA.SchedulerNET.SchedulerConfiguration config)
        {
            this.m_oDataAccess = dataAccess;

            m_nMaxBinNumber = config.BinsPerCart;
            // The starting values are kept as well as copied into the counters, so ResetNumbers
            // can return to them later.
            m_nBinCounter = this.m_iStartingBinNumber = config.StartingBinNumber;
            m_nCartCounter = this.m_iStartingCartNumber = config.StartingCartNumber;

            this.m_oConfig = config;
        }

        public void Initialize(string calnovioConnection, int binsPerCart, int startingBinNumber, int startingCartNumber, BaseDataAccess oDataAccess)
        {
            m_nMaxBinNumber = binsPerCart;
            m_nBinCounter = this.m_iStartingBinNumber = startingBinNumber;
            m_nCartCounter = this.m_iStartingCartNumber = startingCartNumber;

            this.m_sCalnovioConnection = calnovioConnection;

            this.m_oDataAccess = oDataAccess;
        }

        // This is the default implementation of building bins for PMS 
        public virtual bool CreateBinsPMS(List<AssemblySequence> viewItems)
        {
            if (viewItems == null || viewItems.Count == 0)
                return false;

            int previousJobsInCurrentBin = 0;
            string strCart = string.Empty;
            string strBin = string.Empty;

            List<AssemblySequence> binSequences = new List<AssemblySequence>();
            for (int i = 0; i < viewItems.Count; i++)
            {
                binSequences.Clear();

                // With 3 bins per cart, starting bin 1 and cart 1, items get cart 1 bins 1, 2, 3,
                // then the count reaches 3, the action becomes ResetBin and the fourth item gets
                // cart 2 bin 1.
                NumberResetAction resetAction = (previousJobsInCurrentBin > 0 && previousJobsInCurrentBin < m_nMaxBinNumber) ? NumberResetAction.Continue : NumberResetAction.ResetBin;

                AssemblySequence viewItem = viewItems[i];
                // A derived class may skip the item by returning false, which leaves the count
                // unchanged, or may replace the reset action.
                if (ValidateSequence(viewItem.AssemblySequenceID, ref resetAction))
                {
                    if (resetAction == NumberResetAction.Continue)
                        strBin = GetNextBinNumber();
                    else
                    {
                        // Any action other than Continue, including one a derived class chose,
                        // starts a new cart and restarts the count.
                        previousJobsInCurrentBin = 0;
                        ResetNumbers(resetAction);
                        strCart = GetNextCart();
                        strBin = GetNextBinNumber();
                    }

                    binSequences.Add(viewItem);
                    // The list holds only the current item, so each call writes exactly one
                    // assignment.
                    m_oDataAccess.UpdateAssemblyViewItemPMS(binSequences, strBin, strCart);
                    previousJobsInCurrentBin++;
                }
            }

            return true;
        }

        // This is the default implementation of building bins for non-PMS
        public virtual bool CreateBinsBackground(string batchID)
        {
            SqlConnection dbConn = null;
            SqlCommand dbCommand = null;

            try
            {
                // Needs Initialize to have set m_oDataAccess, or this dereference fails.
                dbConn = new SqlConnection(this.m_oDataAccess.FENMEROConnectionString);
                dbConn.Open();

                dbCommand = new SqlCommand("CreateBins", dbConn);
                dbCommand.CommandType = System.Data.CommandType.StoredProcedure;

                dbCommand.Parameters.Add("@BatchID", System.Data.SqlDbType.Int);
                // Convert.ToInt32 throws FormatException when batchID is not numeric text.
                dbCommand.Parameters["@BatchID"].Value = Convert.ToInt32(batchID);

                dbCommand.Parameters.Add("@StartingBin", System.Data.SqlDbType.Int);
                // The current counters are passed, not the starting values, and this method does
                // not advance them.
                dbCommand.Parameters["@StartingBin"].Value = this.m_nBinCounter;

                dbCommand.Parameters.Add("@StartingCart", System.Data.SqlDbType.Int);
                dbCommand.Parameters["@StartingCart"].Value = m_nCartCounter;

                dbCommand.Parameters.Add("@BinsPerCart", System.Data.SqlDbType.Float);
                dbCommand.Parameters["@BinsPerCart"].Value = Convert.ToDouble(m_nMaxBinNumber);

                dbCommand.ExecuteNonQuery();

            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // Runs on success and on failure alike, so the connection is closed and released
                // even when the procedure throws.
                if (dbConn != null)
                {
                    if (dbConn.State != System.Data.ConnectionState.Closed && dbConn.State != System.Data.ConnectionState.Broken)
                        dbConn.Close();
                    dbConn.Dispose();
                    dbConn = null;
                }
                if (dbCommand != null)
                {
                    dbCommand.Dispose();
                    dbCommand = null;
                }
            }

            return true;
        }

        #endregion

        #region Protected members for derived classes

        protected virtual bool ValidateSequence(int sequenceID, ref NumberResetAction ResetAction)
        {
            // The default accepts every sequence and leaves the reset action as the caller
            // computed it.
            return true;
        }

        #endregion
        #region Private members for helper functions

        private string GetNextBinNumber()
        {
            // The value is read before the increment, so the first call after a reset returns the
            // starting number.
            string str = m_nBinCounter.ToString();
            m_nBinCounter++;

            return str;
        }

        private string GetNextCart()
        {
            string str = m_nCartCounter.ToString();
            m_nCartCounter++;

            return str;
        }

        protected virtual void ResetNumbers(NumberResetAction ResetAction)
        {
            // The action is tested as bit flags, so one value can reset the bin counter, the cart
            // counter or both.
            if ((ResetAction & NumberResetAction.ResetBin) == NumberResetAction.ResetBin)
            {
                m_nBinCounter = m_iStartingBinNumber;
            }

            if ((ResetAction & NumberResetAction.ResetCart) == NumberResetAction.ResetCart)
            {
                m_nCartCounter = m_iStartingCartNumber;
            }
        }

        #endregion
    }
}
