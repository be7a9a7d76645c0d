using System;

using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.DataAccess;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.RemoteDataAccess;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;

namespace ZALDETIA.ZALDETIAManager
{
    /// <summary>
    /// Routes line item master saves to the server database or the local cache, based on the data
    /// access object passed in.
    /// </summary>
    public class LineItemMasterManager
    {
        private ZALDETIA.IDataAccess.IDataAccess oDA;

        public LineItemMasterManager(ZALDETIA.IDataAccess.IDataAccess oDA)
        {
            this.oDA = oDA;
        }

        /// <summary>
        /// Add a line item master and all underlying line items to the repository.
        /// Determine whether to add them locally or to the database server based on 
        /// bIsManufacturer.
        /// Note that for the purposes of this method null can be passed in as QuoteID
        /// and the lookup will be performed via an inverse join iwth parent line
        /// item master id.
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="oIM"></param>
        /// <param name="bIsManufacturer"></param>
        /// <returns></returns>
        public Boolean Add(Guid QuoteID, clsLineItemMaster oIM, Boolean bIsManufacturer, QuoteHashCodeTypeVersion quoteHashCodeTypeVersion)
        {
            // Stays Guid.Empty on the manufacturer path, so AddSmart gets no quote history ID from
            // here.
            Guid guidQuoteHistoryID = Guid.Empty;

            Boolean bResult = false;

            if (oDA != null)
            {
                try
                {
                    // A master with no lines is refused; the throw is caught below, so the caller
                    // sees a warning box and a false return.
                    if (oIM.LineItemCount() == 0)
                    {
                        throw new Exception("Error - this line item master has no children");
                    }

                    if (bIsManufacturer)
                    {
                        bResult = AddSmart(QuoteID, oIM, guidQuoteHistoryID, null, quoteHashCodeTypeVersion);
                    }
                    else //local add of slim quote
                    {
                        // The local path loads the whole quote, appends the master and re-saves
                        // the whole quote. If the quote cannot be loaded, it returns false without
                        // a message.
                        clsQuotation oQuote = oDA.LoadQuote(QuoteID);

                        if (oQuote != null)
                        {
                            oQuote.AddLineItemMaster(oIM);
                            bResult = oDA.AddSmartQuote(oQuote, oQuote.PIT.gUserID, out guidQuoteHistoryID);
                        }
                        else
                            return false;
                    }
                }
                catch (Exception Ex)
                {
                    // Any failure is shown as a warning and swallowed, and bResult keeps its last
                    // value. A failure inside AddSmartQuote therefore leaves false.
                    System.Windows.Forms.MessageBox.Show(null, Ex.Message, "",
                        System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                }
            }

            return bResult;
        }

        /// <summary>
        /// This method takes a line item master and all its underlying line items, and
        /// sends a smart payload containing only the fields that have changed.
        /// Altered line items will be removed and added.  New line items will be added.
        /// Note that this method will break the parent chain in the database server but
        /// the calculation engine will rebuild the tree based on rules that are specific to
        /// returning back what was initialized in the line item master.
        /// Note that for the purposes of this method null can be passed in as QuoteID
        /// and the lookup will be performed via an inverse join iwth parent line
        /// item master id.
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="oIM"></param>
        /// <returns></returns>
        public Boolean AddSmart(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, DateTime? quoteLastModified, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion)
        {
            bool rc = false;

            if (oDA != null)
            {
                // Only the remote SQL data access sends anything. With any other data access,
                // nothing is sent and false is returned.
                ARemoteDataAccessSQL remoteDataAccess = oDA as ARemoteDataAccessSQL;
                if (remoteDataAccess != null)
                {
                    rc = remoteDataAccess.AddSmartLineItemMaster(QuoteID, oIM, quoteHistoryID, false, quoteLastModified, null, quoteHashCodeTypeVersion);
                }
            }

            return rc;
        }

        /// <summary>
        /// Delete the Line Item and/or Line Item Master(s), if they exist.
        /// </summary>
        /// <param name="lineItemMasterID"></param>
        /// <param name="quoteID"></param>
        /// <returns></returns>
        public Boolean Delete(Guid lineItemMasterID, Guid quoteID)
        {
            Boolean bResult = false;

            if (oDA != null)
            {
                // With a null oDA this returns false without trying anything.
                bResult = oDA.DeleteLineItemMaster(lineItemMasterID, quoteID);
            }

            return bResult;
        }
    }
}
