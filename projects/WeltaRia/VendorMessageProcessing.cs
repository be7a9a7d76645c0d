/*
 * Decides, for one quote, whether it must be downloaded, uploaded or refreshed from pending
 * messages, and runs the upload and message steps through separate worker objects. Each check or
 * step that fails adds its reasons to one error list, which the caller reads afterwards through
 * ErrorMessages. Nothing clears that list, so one instance keeps errors across all of its calls.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;
using WeltaRia.ProgrammingPoints;

namespace WeltaRia
{
  internal class VendorMessageProcessing
  {
    private clsApplicationObject m_oAppObject;
    private List<string> m_alErrorMessages;
    private AProgrammingPoints m_oProgrammingPoints;

    public VendorMessageProcessing(ZALDETIA.ApplicationObject.clsApplicationObject AppObject, ProgrammingPoints.AProgrammingPoints programmingPoints)
    {
      m_oAppObject = AppObject;
      m_alErrorMessages = new List<string>();
      m_oProgrammingPoints = programmingPoints;
    }

    public List<string> ErrorMessages
    {
      get { return m_alErrorMessages; }
    }

    /// <summary>
    /// Returns true only when the quote is missing locally and the network is up. A missing quote
    /// with no network adds an error and returns false, and a quote that already exists also
    /// returns false.
    /// </summary>
    public bool QuoteDownloadNeeded(Guid quoteID)
    {
      if (!m_oAppObject.LocalDataAccess.QuoteExists(quoteID))
      {
        if (m_oAppObject.NetworkIsAvaliable)
        {
          return true;
        }
        else
        {
          m_alErrorMessages.Add("The quote does not exist on the local machine and cannot be downloaded without a network connection.");
        }
      }
      return false;
    }

    public bool QuoteUploadNeeded(Guid quoteID)
    {
      // A dirty bit of 1 marks local changes that have not been sent yet.
      return ((int)m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(quoteID) == 1);
    }

    public bool UploadQuote(Guid quoteID)
    {
      // The upload worker is disposed when this block ends, so its errors are copied out before
      // leaving it.
      using (WeltaRia.ZALDETIAMessageManager.UploadQuoteThread oUQS = new ZALDETIAMessageManager.UploadQuoteThread(m_oAppObject, m_oProgrammingPoints))
      {
        if (!oUQS.DoProcessQuote(quoteID, true))
        {
          m_alErrorMessages.AddRange(oUQS.ErrorMessages);
          return false;
        }
      }
      return true;
    }

    public bool ProcessMessagesForQuote(Guid quoteID, DateTime DealerTimeStamp)
    {
      bool runKenexa = false;
      WeltaRia.ZALDETIAMessageManager.DownloadMessagesForQuote oDMS = new ZALDETIAMessageManager.DownloadMessagesForQuote(quoteID,m_oAppObject);
      if (oDMS.DownloadMessages())
      {
        WeltaRia.ZALDETIAMessageManager.ProcessMessagesForQuote oPMS = new ZALDETIAMessageManager.ProcessMessagesForQuote(quoteID, m_oAppObject);
        if (oPMS.ProcessMessages())
        {
          runKenexa = true;
        }
        else
        {
          m_alErrorMessages.AddRange(oPMS.ErrorMessages);
        }
      }
      else
      {
        m_alErrorMessages.AddRange(oDMS.ErrorMessages);
      }

      //regardless of the recieved messages - force the load if the quote has been updated since the dealer had it
      if (m_oAppObject.LocalDataAccess.GetLastUpdateTime(quoteID) > DealerTimeStamp)
      {
        runKenexa = true;
      }

      return runKenexa;
    }

    private bool QuoteTimeStampDoesNotMatch(Guid quoteID)
    {
      bool returnVal = false;
      DateTime lastLocalTimeStamp = m_oAppObject.LocalDataAccess.GetLastUpdateTime(quoteID);
      DateTime LastRemoteTimeStamp = DateTime.MinValue;
      WebCommon.ReturnCodes rc = m_oAppObject.RemoteDataAccess.GetQuoteLastUpdated(quoteID, ref LastRemoteTimeStamp);

      // A newer remote time only counts when the query found the quote; any other return code
      // leaves the result false.
      if ((rc == WebCommon.ReturnCodes.Success_QueryFound) && (LastRemoteTimeStamp > lastLocalTimeStamp))
      {
        returnVal = true;
      }

      return returnVal;
    }
  }
}
