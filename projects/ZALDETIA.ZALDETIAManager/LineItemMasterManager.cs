using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using System;
using System.Windows.Forms;
using QuoteHashCodeTypeVersion = WeltaRia.WebCommon.QuoteHashCodeTypeVersion;

namespace ZALDETIA.ZALDETIAManager
{
    public class LineItemMasterManager
    {
        /// <summary>
        /// A null data access object makes every method here report failure without throwing.
        /// </summary>
        private IDataAccess.IDataAccess oDA;

        /// <summary>
        /// The constructor that initializes the data access object
        /// </summary>
        public LineItemMasterManager(IDataAccess.IDataAccess oDA)
        {
            this.oDA = oDA;
        }

        /// <summary>
        /// Adds the specified line item to the database.
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="oIM"></param>
        /// <param name="bIsManufacturer"></param>
        /// <param name="quoteHashCodeTypeVersion"></param>
        /// <returns>Success indicator</returns>
        public bool Add(Guid QuoteID, clsLineItemMaster oIM, bool bIsManufacturer, QuoteHashCodeTypeVersion quoteHashCodeTypeVersion)
        {
            Guid gQuoteHistoryID = Guid.Empty;
            bool bAdded = false;

            if (oDA != null)
            {
                try
                {
                    // A master with no line items is rejected. The exception is caught below,
                    // shown as a warning box, and the method returns false.
                    if (oIM.LineItemCount() == 0)
                    {
                        throw new Exception("Error - this line item master has no children");
                    }

                    // different algorithm depending on role
                    if (bIsManufacturer)
                    {
                        // Manufacturers save the master directly with an empty history ID and no
                        // last-modified time.
                        bAdded = AddSmart(QuoteID, oIM, gQuoteHistoryID, null, quoteHashCodeTypeVersion);
                    }
                    else
                    {
                        // load the quote then add the master with its history id
                        // then call the dealer save method (AddSmartQuote) on the quote 
                        // passing in "by reference" the history id that we used
                        clsQuotation Q = new clsQuotation();
                        Q.QuotationID = QuoteID;

                        // Dealers reload the whole quote and save it with the master added,
                        // because the dealer save works on whole quotes.
                        oDA.LoadQuote(ref Q);
                        Q.AddLineItemMaster(oIM);

                        bAdded = oDA.AddSmartQuote(Q, Q.PIT.gUserID, out gQuoteHistoryID);
                    }
                }
                catch (Exception E)
                {
                    System.Windows.Forms.MessageBox.Show(null, E.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            return bAdded;
        }

        /// <summary>
        /// Adds a line item used by dealer and manufacturer.
        /// </summary>
        public bool AddSmart(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, DateTime? quoteLastModified, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion)
        {
            bool bAdded = false;

            // AddSmart reports the server's save. Only remote SQL data access saves the line
            // here; with local data access nothing is written and it reports false.
            if((oDA != null))
            {
                // this is the currently new smart algorithm for updating the line (not for local runs)
                if (oDA is ARemoteDataAccessSQL oRDA)
                    bAdded = oRDA.AddSmartLineItemMaster(QuoteID, oIM, quoteHistoryID, false, quoteLastModified, null, quoteHashCodeTypeVersion);
            }

            return bAdded;
        }

        /// <summary>
        /// Calls the data access method to delete a line item master.
        /// </summary>
        public bool Delete(Guid lineItemMasterID, Guid quoteID)
        {
            bool deleted = false;
            if ((oDA != null))
            {
                deleted = oDA.DeleteLineItemMaster(lineItemMasterID, quoteID);
            }
            return deleted;
        }
    }
}
