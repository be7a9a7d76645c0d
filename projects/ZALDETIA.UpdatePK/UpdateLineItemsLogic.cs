/*
 * Holds a quote and its price-keeping options so that a caller can run the update PK over all of
 * the quote's lines through UpdatePKStatic.RunUpdatePK and then read Success.
 */
using System;
using System.Collections.Generic;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.UpdatePK
{
    /// <summary>Runs a quote's lines through the update PK (BrataTec's service orders): Success tells whether every line was updated.</summary>
    public class UpdateLineItemsLogic
    {
        private readonly clsQuotation m_oQuote;
        private readonly clsApplicationObject m_oAppObject;
        private readonly AProgrammingPoints m_oProgrammingPoints;
        private readonly bool m_bKeepPrices;
        private readonly bool m_bKeepCustomerPrices;

        public UpdateLineItemsLogic(clsQuotation quote, clsApplicationObject appObject, ZALDETIA.IDataAccess.IDataAccess dataAccess, AProgrammingPoints programmingPoints,
            bool keepPrices, bool keepCustomerPrices, bool useThreadedDialog, bool checkForProgrammingPoint, bool setRequiredFlags, bool forCopy,
            List<Guid> sourceLineItemMasterIDs)
        {
            m_oQuote = quote;
            m_oAppObject = appObject;
            m_oProgrammingPoints = programmingPoints;
            m_bKeepPrices = keepPrices;
            m_bKeepCustomerPrices = keepCustomerPrices;
        }

        /// <summary>
        /// False until ProcessLineItems has run.
        /// </summary>
        public bool Success { get; private set; }

        /// <summary>Updates every line of the quote, without messages.</summary>
        public void ProcessLineItems(bool updatePK, bool showProgress, bool showErrors, int lcid)
        {
            // Null IDs select every line, and showErrors false turns on suppressUI, so failures
            // show no message box; any box that is shown has no owner window. Each call replaces
            // Success, which is false if any line failed.
            Success = UpdatePKStatic.RunUpdatePK(m_oQuote, null, m_oAppObject, m_oProgrammingPoints, m_bKeepPrices, m_bKeepCustomerPrices, !showErrors, false, null);
        }
    }
}
