/*
 * Exposes a .NET Remoting singleton on a local TCP channel so another process on the machine can
 * drive this application. Initalize registers the channel on a port the system picks and writes
 * that port to a file for clients to read, and Dispose takes the channel down again. Each
 * RunFunction call parses a serialized request, passes the OkToRun checks under one static lock
 * and hands the work to static events that the host application subscribes to; quote retrieval
 * first syncs the quote through VendorMessageProcessing. Results reach the client later through
 * the QuoteClosed callback, and failures collect in a static error list that the client polls
 * through HasException and RemoteErrorMessages. The constructor that takes the application object
 * must run before any remote call, because the instance that remoting creates relies on the
 * statics it sets.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Remoting.Channels;
using ZALDETIA.ApplicationConfiguration;
using System.IO;
using System.Threading;
using WeltaRia.Log;
using System.Collections;
using TormeVex;
using TormeVex.Quotation;
using System.Runtime.Serialization.Formatters;

namespace WeltaRia
{
  public class VendorRemoteHost : MarshalByRefObject, IVendorRemoteInterface
  {
    /// <summary>
    /// Limits how many nested exceptions CreateErrorMessage writes out.
    /// </summary>
    private const int m_iMaxErrorDepth = 5;
    private const string m_sLogFileName = "VendorHost.log";

    /// <summary>
    /// These static events link the remote instances to the host application. An action whose event
    /// has no subscriber does nothing and reports false.
    /// </summary>
    public delegate void OnCreateNewQuote(QuoteInputData InputData);
    public static event OnCreateNewQuote CreateNewQuote;

    public delegate bool OnEditQuote(QuoteInputData InputData);
    public static event OnEditQuote EditQuote;

    public delegate bool OnQuoteAction(QuoteInputData qid, QuoteActions action, bool SuppressUI);
    public static event OnQuoteAction QuoteAction;

    public delegate string OnGetVendorSecurity(int VendorID);
    public static event OnGetVendorSecurity GetSecurity;

    public delegate void OnShutDownApplication();
    public static event OnShutDownApplication ShutdownApplication;

    private TcpChannel m_oTSC;
    /// <summary>
    /// Guards the shared static state below and makes remote calls run one at a time.
    /// </summary>
    private static object StaticLock = new object();

    private static string m_sAppPath;
    private static ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
    private static WeltaRia.Log.LogUtility m_oLog;
    private static TormeVex.LoginState m_eLoginState;
    /// <summary>
    /// Set while RunFunction works, so that Dispose can wait for it and OkToRun can refuse
    /// overlapping calls.
    /// </summary>
    private static bool m_bRunningFunction = false;
    private static Guid m_gClosedQuoteID = Guid.Empty;
    private static RemoteErrorMessageList m_oErrorMessageList;

    /// <summary>
    /// Holds the instance that last had a QuoteClosed handler added, so that QuoteIsClosed called
    /// on another instance can still reach the remote subscriber.
    /// </summary>
    private static VendorRemoteHost m_oQuoteClosedEventHolder;
    private WeltaRia.ProgrammingPoints.AProgrammingPoints m_oProgrammingPoints;
 
    /// <summary>
    /// Used when remoting creates the singleton for a client. It relies on the log set up by the
    /// other constructor, and it starts a fresh error list that replaces any list already held in
    /// the shared static.
    /// </summary>
    public VendorRemoteHost()
    {
      m_oLog.PostMessage("External user connection");
      ErrorList = new RemoteErrorMessageList();
    }

    /// <summary>
    /// Called by the host application to set the shared statics; the log file is placed in the
    /// folder of this assembly.
    /// </summary>
    public VendorRemoteHost(ZALDETIA.ApplicationObject.clsApplicationObject AppObject, TormeVex.LoginState loginState, ProgrammingPoints.AProgrammingPoints programmingPoints)
    {
      m_oAppObject = AppObject;
      m_eLoginState = loginState;
      m_sAppPath = typeof(VendorRemoteHost).Assembly.Location;
      m_sAppPath = Path.GetDirectoryName(m_sAppPath);
      m_oLog = new LogUtility(m_sAppPath, m_sLogFileName);
      m_oProgrammingPoints = programmingPoints;
    }

    /// <summary>
    /// Returning null gives the remote object an unlimited lease, so remoting does not collect the
    /// singleton while the host runs.
    /// </summary>
    public override object InitializeLifetimeService()
    {
      return null;
    }

    public bool IsAlive()
    {
      return true;
    }

    public string GetVersion()
    {
      // This value is returned when reading the version file throws.
      string sVer = "0.0.0.0";
      try
      {
        sVer = GetAppVersionInfo();
      }
      catch (Exception e)
      {
        ErrorList.AddErrorMessage(CreateErrorMessage(e));
        m_oLog.PostMessage(e);
      }
      return sVer;
    }

    /// <summary>
    /// Returns false when OkToRun refuses, when the action has no subscriber, or when an exception
    /// is caught. OutPutData stays null except for the password request.
    /// </summary>
    public bool RunFunction(string InputData, out string OutPutData)
    {
      m_oLog.PostMessage("RunFunction hit");
      bool bReturnVal = false;
      OutPutData = null;

      // The whole request runs under the static lock, so a second client call waits here until the
      // first one ends.
      lock (StaticLock)
      {
        if (OkToRun(false))
        {
          m_bRunningFunction = true;
          try
          {
            // The request is read twice: first only for its action, then again into a
            // QuoteInputData inside the chosen case.
            RunFunctionBaseClass oBaseClass = new RunFunctionBaseClass();
            oBaseClass.LoadSerialization(InputData);
            m_oLog.PostMessage("external user requested action of " + oBaseClass.Action.ToString());
            switch (oBaseClass.Action)
            {
              case RunFunctionAction.CreateQuote:
                QuoteInputData oCreateQuote = new QuoteInputData(RunFunctionAction.InvalidAction);
                oCreateQuote.LoadSerialization(InputData);
                if (CreateNewQuote != null)
                {
                  // Each dispatched action resets the closed quote ID before it hands off.
                  ClosedQuoteID = Guid.Empty;
                  // Create raises its event without getting a result back and reports true as soon
                  // as a handler exists.
                  CreateNewQuote(oCreateQuote);
                  bReturnVal = true;
                }
                break;

              case RunFunctionAction.EditQuote:
                QuoteInputData oEditQuote = new QuoteInputData(RunFunctionAction.InvalidAction);
                oEditQuote.LoadSerialization(InputData);
                if (EditQuote != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = EditQuote(oEditQuote);
                }
                break;

              case RunFunctionAction.CopyQuote:
                QuoteInputData oCopyQuote = new QuoteInputData(RunFunctionAction.InvalidAction);
                oCopyQuote.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oCopyQuote, QuoteActions.Copy, false);
                }
                break;

              case RunFunctionAction.ReopenQuote:
                QuoteInputData oReOpen = new QuoteInputData(RunFunctionAction.InvalidAction);
                oReOpen.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oReOpen, QuoteActions.Reopen, false);
                }
                break;

              case RunFunctionAction.GetProposal:
                QuoteInputData oGetProposal = new QuoteInputData(RunFunctionAction.InvalidAction);
                oGetProposal.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oGetProposal, QuoteActions.Proposal, false);
                }
                break;

              case RunFunctionAction.GetWork:
                QuoteInputData oGetWork = new QuoteInputData(RunFunctionAction.InvalidAction);
                oGetWork.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oGetWork, QuoteActions.Work, false);
                }
                break;

              case RunFunctionAction.MarkQuoteBodyAsLost:
                QuoteInputData oBodylost = new QuoteInputData(RunFunctionAction.InvalidAction);
                oBodylost.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oBodylost, QuoteActions.LostBody, false);
                }
                break;

              case RunFunctionAction.MarkQuoteAsLost:
                QuoteInputData oLost = new QuoteInputData(RunFunctionAction.InvalidAction);
                oLost.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oLost, QuoteActions.Lost, false);
                }
                break;

              case RunFunctionAction.MarkQuoteAsWon:
                QuoteInputData oWon = new QuoteInputData(RunFunctionAction.InvalidAction);
                oWon.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oWon, QuoteActions.Won, false);
                }
                break;

              case RunFunctionAction.GetQuoteByID:
                QuoteInputData oNormalGet = new QuoteInputData(RunFunctionAction.InvalidAction);
                oNormalGet.LoadSerialization(InputData);

                VendorMessageProcessing oVMP = new VendorMessageProcessing(m_oAppObject, m_oProgrammingPoints);
                bool uploadReturnValue = false;
                bool processMessagesReturnValue = false;
                // A quote missing locally goes straight to loading. Otherwise local changes are
                // uploaded first when the network is up, and pending messages are processed only
                // if that upload succeeded or was not needed.
                bool downloadNeeded = oVMP.QuoteDownloadNeeded(oNormalGet.QuoteID);
                if (!downloadNeeded)
                {
                  bool CanContinue = true;

                  if ((m_oAppObject.NetworkIsAvaliable) && (oVMP.QuoteUploadNeeded(oNormalGet.QuoteID)))
                  {
                    m_oLog.PostMessage("uploading quote : " + oNormalGet.QuoteID.ToString());
                    CanContinue = uploadReturnValue = oVMP.UploadQuote(oNormalGet.QuoteID);
                    m_oLog.PostMessage("done uploading quote : " + oNormalGet.QuoteID.ToString() + " return code is : " + uploadReturnValue.ToString());
                  }

                  if (CanContinue)
                  {
                    m_oLog.PostMessage("processing quote : " + oNormalGet.QuoteID.ToString());
                    processMessagesReturnValue = oVMP.ProcessMessagesForQuote(oNormalGet.QuoteID, oNormalGet.DealerCopyLastUpdated);
                    m_oLog.PostMessage("done processing quote : " + oNormalGet.QuoteID.ToString() + " return code is : " + processMessagesReturnValue.ToString());
                  }
                }

                // Example: a local quote with nothing to upload, no new messages and a dealer copy
                // no older than the local one gives three false values, so nothing loads. The
                // collected errors are passed on, and an empty QuoteClosed event tells the client
                // the request is over.
                if (uploadReturnValue || processMessagesReturnValue || downloadNeeded)
                {
                  if (QuoteAction != null)
                  {
                    ClosedQuoteID = Guid.Empty;
                    m_oLog.PostMessage("loading requested quote via event : " + oNormalGet.QuoteID.ToString());
                    // Passes true for SuppressUI, so this load runs without showing the UI.
                    bReturnVal = QuoteAction(oNormalGet, QuoteActions.NormalGetByID, true);
                  }
                }
                else
                {
                  if (oVMP.ErrorMessages.Count > 0)
                  {
                    foreach (string s in oVMP.ErrorMessages)
                    {
                      ErrorList.AddErrorMessage(s);
                    }
                  }
                  FireEmptyQuoteClosedEvent();
                }
                break;

              case RunFunctionAction.PrintProposal:
                QuoteInputData oPrintProposal = new QuoteInputData(RunFunctionAction.InvalidAction);
                oPrintProposal.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oPrintProposal, QuoteActions.PrintProposal, false);
                }
                break;

              case RunFunctionAction.PrintWorkOrder:
                QuoteInputData oPrintWorkOrder = new QuoteInputData(RunFunctionAction.InvalidAction);
                oPrintWorkOrder.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oPrintWorkOrder, QuoteActions.PrintWorkorder, true);
                }
                break;

              case RunFunctionAction.GetVendorPassword:
                QuoteInputData oGetPassword = new QuoteInputData(RunFunctionAction.InvalidAction);
                oGetPassword.LoadSerialization(InputData);
                if (GetSecurity != null)
                {
                  OutPutData = GetSecurity(oGetPassword.VendorID);
                  bReturnVal = true;
                }
                break;

              case RunFunctionAction.CreateBlankQuote:
                // The blank quote cases build their input with their own action instead of
                // InvalidAction.
                QuoteInputData oCreateBlankQuote = new QuoteInputData(RunFunctionAction.CreateBlankQuote);
                oCreateBlankQuote.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oCreateBlankQuote, QuoteActions.BlankQuote, true);
                }
                break;

              case RunFunctionAction.ViewInvoice:
                QuoteInputData oViewInvoice = new QuoteInputData(RunFunctionAction.InvalidAction);
                oViewInvoice.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oViewInvoice, QuoteActions.ViewInvoice, true);
                }
                break;

              case RunFunctionAction.CreateBlankBackgroundQuote:
                QuoteInputData oCreateBlankBackgroundQuote = new QuoteInputData(RunFunctionAction.CreateBlankBackgroundQuote);
                oCreateBlankBackgroundQuote.LoadSerialization(InputData);
                if (QuoteAction != null)
                {
                  ClosedQuoteID = Guid.Empty;
                  bReturnVal = QuoteAction(oCreateBlankBackgroundQuote, QuoteActions.BlankBackgroundQuote, true);
                }
                break;


              // An unknown action only adds an error and logs it, so the call returns false.
              default:
                string sError = "Unable to handle action of " + oBaseClass.Action.ToString() + " probably due to application versions being different.";
                ErrorList.AddErrorMessage(sError);
                m_oLog.PostMessage(sError);
                break;
            }
          }
          catch (Exception e)
          {
            ErrorList.AddErrorMessage(CreateErrorMessage(e));
            m_oLog.PostMessage(e);
          }
          finally
          {
            // Cleared even when a handler throws, so that Dispose and later calls are not blocked.
            m_bRunningFunction = false;
          }
        }
      }
      return bReturnVal;
    }

    /// <summary>
    /// Raises ShutdownApplication and reports true once it returns; any exception goes to the
    /// shared error list.
    /// </summary>
    public bool ShutDown()
    {
      bool bReturnVal = false;
      lock (StaticLock)
      {
        // A shutdown skips the configuration and login checks, but only while no function is
        // running.
        if (OkToRun(true))
        {
          try
          {
            m_oLog.PostMessage("External user is requesting shutdown");
            if (ShutdownApplication != null)
            {
              ShutdownApplication();
              m_oLog.PostMessage("Requested paradigm.exe shutdown");
              bReturnVal = true;
            }
          }
          catch (Exception e)
          {
            ErrorList.AddErrorMessage(CreateErrorMessage(e));
            m_oLog.PostMessage(e);
          }
          finally
          {
            m_bRunningFunction = false;
          }
        }
      }
      return bReturnVal;
    }

    /// <summary>
    /// True while the shared error list holds any message; reading this property does not clear the
    /// list.
    /// </summary>
    public bool HasException
    {
      get
      {
        bool bRetVal;
        lock (StaticLock)
        {
          if (ErrorList.Count > 0)
          {
            bRetVal = true;
          }
          else
          {
            bRetVal = false;
          }
        }
        return bRetVal;
      }
    }

    /// <summary>
    /// Serializes all queued errors and empties the list in one locked step, so each message is
    /// handed to the client once.
    /// </summary>
    public string RemoteErrorMessages
    {
      get
      {
        string sRet;
        lock (StaticLock)
        {
          sRet = m_oErrorMessageList.GetSerialization();
          m_oErrorMessageList.Clear();
        }
        return sRet;
      }
    }

    /// <summary>
    /// Every access reaches the single static list shared by all instances.
    /// </summary>
    private RemoteErrorMessageList ErrorList
    {
      get
      {
        RemoteErrorMessageList oRet;
        lock (StaticLock)
        {
          oRet = m_oErrorMessageList;
        }
        return oRet;
      }
      set
      {
        lock (StaticLock)
        {
          m_oErrorMessageList = value;
        }
      }
    }

    /// <summary>
    /// Backing event for the custom accessor below; QuoteIsClosed raises it.
    /// </summary>
    public event OnQuoteClosed _QuoteClosed;
    public event OnQuoteClosed QuoteClosed
    {
      add
      {
        m_oLog.PostMessage("client wiring QuoteClosed");
        // Stores this instance in the static. Removing any handler clears that reference, even if
        // other handlers remain.
        m_oQuoteClosedEventHolder = this;
        _QuoteClosed += value;
      }
      remove
      {
        _QuoteClosed -= value;
        m_oQuoteClosedEventHolder = null;
      }
    }

    public void Dispose()
    {
      try
      {
        m_oLog.PostMessage("Stopping host...");
        int iCount = 0;

        // Waits at most about eleven seconds for a running function: the counter passes 10 only
        // after eleven one-second sleeps.
        while (m_bRunningFunction)
        {
          if (iCount > 10)
          {
            break;
          }
          Thread.Sleep(1000);
          iCount++;
        }
        // The port file is removed first, so clients stop finding a port that is about to close.
        // An error ends the first block silently, and the channel is still unregistered in the
        // second block.
        DeletePortNumberFile();
        m_oTSC.StopListening(null);
        m_oLog.PostMessage("Host Stopped");
      }
      catch { }
      try
      {
        ChannelServices.UnregisterChannel(m_oTSC);
      }
      catch { }
    }

    public void Initalize()
    {
      try
      {
        m_oLog.PostMessage("Starting Host...");
        // A port file left from an earlier run is removed before the new port is known.
        DeletePortNumberFile();
        
        BinaryServerFormatterSinkProvider provider = new BinaryServerFormatterSinkProvider();
        // The Full filter level lets remoting deserialize delegates and object references, which
        // the QuoteClosed callback from a client needs.
        provider.TypeFilterLevel = TypeFilterLevel.Full;

        BinaryClientFormatterSinkProvider clientProv = new BinaryClientFormatterSinkProvider();

        IDictionary props = new Hashtable();
        // Port 0 asks the system for any free port, and rejectRemoteRequests accepts connections
        // only from this machine.
        props["port"] = 0;
        props["rejectRemoteRequests"] = true;

        m_oTSC = new TcpChannel(props, clientProv, provider);
        ChannelServices.RegisterChannel(m_oTSC, false);

        // Remoting creates one shared instance with the parameterless constructor when the first
        // client call reaches the VendorSystem URI.
        RemotingConfiguration.RegisterWellKnownServiceType(typeof(VendorRemoteHost),
            "VendorSystem", WellKnownObjectMode.Singleton);
        if (m_oTSC.ChannelData != null)
        {
          ChannelDataStore channelData = (ChannelDataStore)m_oTSC.ChannelData;
          WritePortNumberFile(channelData);
          m_oLog.PostMessage("Host Started");
        }
        else
        {
          m_oLog.PostMessage("unable to determine port number!");
        }
      }
      catch (Exception e)
      {
        // Startup errors are only logged, and no port file is written in that case.
        m_oLog.PostMessage(e.Message, e.Source, e.StackTrace);
      }
    }


    public void AddMessages(List<string> messages)
    {
      if (messages != null)
      {
        foreach (string sMessage in messages)
        {
          AddMessage(sMessage);
        }
      }
    }

    /// <summary>
    /// Skips blank messages, and skips all messages while no error list exists yet.
    /// </summary>
    public void AddMessage(string message)
    {
      if (ErrorList != null && !string.IsNullOrEmpty(message))
      {
        ErrorList.AddErrorMessage(message);
      }
    }

    /// <summary>
    /// With no quote and no uploaded ID, an empty QuoteOutputData is serialized; this is used when
    /// a request loads nothing.
    /// </summary>
    public void FireEmptyQuoteClosedEvent()
    {
      QuoteIsClosed(null);
    }

    public void QuoteIsUploaded(Guid UploadedQuoteID)
    {
      QuoteIsClosed(null, UploadedQuoteID);
    }

    public void QuoteIsClosed(clsQuotation quote)
    {
      QuoteIsClosed(quote, Guid.Empty);
    }

    /// <summary>
    /// Raises the event on this instance when it has handlers, otherwise on the instance held in
    /// the static. With neither, the close is only logged.
    /// </summary>
    private void QuoteIsClosed(clsQuotation quote, Guid UploadedQuoteID)
    {
      m_oLog.PostMessage("Quote Closed");
      if (_QuoteClosed != null)
      {
        m_oLog.PostMessage("throwing quote closed event");
        _QuoteClosed(CreateOutputData(quote, UploadedQuoteID).GetSerialization());
      }
      else if (m_oQuoteClosedEventHolder != null)
      {
        m_oLog.PostMessage("throwing quote closed event via static ref");
        m_oQuoteClosedEventHolder._QuoteClosed(CreateOutputData(quote, UploadedQuoteID).GetSerialization());
      }
    }

    /// <summary>
    /// Fills the quote fields when a quote is given and the upload fields when an ID is given. When
    /// both are given, the uploaded ID overwrites ProcessedQuoteID.
    /// </summary>
    private QuoteOutputData CreateOutputData(clsQuotation quote, Guid UploadedQuoteID)
    {
      QuoteOutputData outputFile = new QuoteOutputData();
      if (quote != null)
      {
        outputFile.QuoteXML = quote.GetSerialization(true);
        outputFile.ProcessedQuoteID = quote.QuotationID;
        // The quote is dirty only when its dirty bit is 1; without an application object this is
        // false.
        outputFile.QuoteIsDirty = (m_oAppObject != null && (int)m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(quote.QuotationID) == 1);
      }

      if (UploadedQuoteID != Guid.Empty)
      {
        outputFile.ProcessedQuoteID = UploadedQuoteID;
        outputFile.BackgroundProcessingComplete = true;
        outputFile.LastServerUpdate = m_oAppObject.LocalDataAccess.GetLastUpdateTime(UploadedQuoteID);
      }

      return outputFile;
    }

    private Guid ClosedQuoteID
    {
      get
      {
        return m_gClosedQuoteID;
      }
      set
      {
        m_gClosedQuoteID = value;
      }
    }

    /// <summary>
    /// Checks run in order. A shutdown with nothing running passes at once. Otherwise the system
    /// must allow vendor use, the login must be authenticated, and no function may be running. The
    /// configuration and login failures add a message, while a busy host fails without one.
    /// </summary>
    private bool OkToRun(bool ShutDownRequested)
    {
      bool bReturnVal = false;

      if (ShutDownRequested && !m_bRunningFunction)
      {
        bReturnVal = true;
      }
      else if (!m_oAppObject.AppConfig.AllowUsageAsVendorSystem)
      {
        AddMessage("This system cannot be ran as a vendor - please contact your system admin");
      }
      else if (m_eLoginState != LoginState.Authenticated)
      {
        AddMessage("Authentication failed with a status of: " + m_eLoginState.ToString() + " - please contact your system admin");
      }
      else if (!m_bRunningFunction)
      {
        bReturnVal = true;
      }
      return bReturnVal;
    }

    private string GetAppVersionInfo()
    {
      return ZALDETIA.Versioning.ApplicationVersioning.ReadVersionFile(m_sAppPath, "FENMERO_App.ver");
    }

    private string CreateErrorMessage(Exception Error)
    {
      int iCount = 0;
      return CreateErrorMessage(Error, ref iCount);
    }

    /// <summary>
    /// Writes one block per exception and recurses into InnerException. The shared counter stops
    /// the chain after five levels, so an exception with seven nested inner ones shows only the
    /// outer five.
    /// </summary>
    private string CreateErrorMessage(Exception Error, ref int CurrentDepth)
    {
      StringBuilder sb = new StringBuilder();

      if (Error != null && CurrentDepth < m_iMaxErrorDepth)
      {
        sb.AppendLine("Error Message : " + Error.Message);
        sb.AppendLine("Error Source : " + Error.Source);
        sb.AppendLine("Error Type : " + Error.GetType().ToString());
        sb.AppendLine("Error Stack Trace : " + Error.StackTrace);
        sb.AppendLine();
        sb.AppendLine();
        CurrentDepth++;
        sb.Append(CreateErrorMessage(Error.InnerException, ref CurrentDepth));
      }

      return sb.ToString();
    }

    /// <summary>
    /// The port file path is the assembly folder joined with the file name that the application
    /// object provides.
    /// </summary>
    private void DeletePortNumberFile()
    {
      if (File.Exists(m_sAppPath + "\\" + m_oAppObject.VendorModePortFile))
      {
        File.Delete(m_sAppPath + "\\" + m_oAppObject.VendorModePortFile);
      }
    }

    private void WritePortNumberFile(ChannelDataStore data)
    {
      bool bHasWritten = false;

      foreach (string s in data.ChannelUris)
      {
        m_oLog.PostMessage(s);
        if (s.StartsWith(@"tcp://"))
        {
          string sPort = s.Substring(s.LastIndexOf(':') + 1);
          WriteFile(m_sAppPath + "\\" + m_oAppObject.VendorModePortFile, sPort);
          m_oLog.PostMessage("Port is: " + sPort);
          bHasWritten = true;
          break;
        }
      }
      if (!bHasWritten)
      {
        m_oLog.PostMessage("ERROR - cannot determine port. Client will be unable to connect!");
      }
    }


    private void WriteFile(string FileName, string Data)
    {
      // Overwrites any existing file with the port followed by a line break.
      StreamWriter SW = new StreamWriter(FileName, false);
      SW.WriteLine(Data);
      SW.Flush();
      SW.Close();
    }
  }
}
