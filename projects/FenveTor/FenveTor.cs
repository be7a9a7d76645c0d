/*
 * Exposes a WCF service whose operations open SQL connections or build a per-call application
 * object, delegate to data access helpers, and report the outcome as a return code in a response
 * object instead of throwing. Some operations first validate a session ID from the message header;
 * GetDeliveryZones, SetLastUpdateCheck, SetConfirmedDeliveryDate, GetQuoteTasksForUser and IsAlive
 * do not. WebServiceStatic builds each application object by asking the database for the client of
 * a user and quote, then loading that user, using app settings read through Configuration and a
 * configuration object loaded once by a static constructor. Changing a confirmed delivery date
 * runs in a fixed order: check the quote exists, lock it exclusively, load, edit the header XML,
 * save, update flags, and unlock in a finally block.
 */
using System;
using System.Data.SqlClient;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;
using TormeVex.Quotation;
using WeltaRia;
using ZALDETIA.WCF;
using GarbeLia;
using WeltaRia.WebCommon;
using SolvaNor;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.NameValue;
using TormeVex;
using System.IO;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Xml;

namespace FenveTor
{

	/// <summary>
	/// Pairs an application object with the user and client IDs it was created for.
	/// </summary>
	public class ApplicationObjectWrapper
	{
		public ApplicationObjectWrapper(clsApplicationObject appObject, Guid userID, Guid clientID)
		{
			AppObject = appObject;
			UserID = userID;
			ClientID = clientID;
		}

		public clsApplicationObject AppObject { get; set; }
		public Guid ClientID { get; set; }
		public Guid UserID { get; set; }
	}

	/// <summary>
	/// Holds one configuration object for the whole service, loaded by the static constructor; the
	/// getter and the setter take the same lock, so a reader never sees a half-finished assignment.
	/// </summary>
	public static class ApplicationConfigurationWrapper
	{
		static readonly string m_sLocker;
		static clsApplicationConfiguration m_oApplicationConfiguration;

		/// <summary>
		/// Runs once before the first use of ApplicationConfiguration. If the ParadigmPlus setting
		/// is missing, reading the path throws inside this constructor, and the type then fails on
		/// every later use. The accessors called from inside re-enter the same lock, which a
		/// Monitor lock allows on one thread.
		/// </summary>
		static ApplicationConfigurationWrapper()
		{
			m_sLocker = "locker";
			lock (m_sLocker)
			{
				LoadApplicationConfiguration();
			}
		}

		public static clsApplicationConfiguration ApplicationConfiguration
		{
			get
			{
				lock (m_sLocker)
				{
					return m_oApplicationConfiguration;
				}
			}

			private set
			{
				lock (m_sLocker)
				{
					m_oApplicationConfiguration = value;
				}
			}
		}

		/// <summary>
		/// Calls ReInitialize on an existing object, otherwise creates one; since only the static
		/// constructor calls this and the field starts null, in practice the creation branch is the
		/// one that runs.
		/// </summary>
		private static void LoadApplicationConfiguration()
		{
			string sPath = Configuration.BraberenConfigurationFileLocation;

			// With an empty path or a missing directory the configuration stays null;
			// CreateApplicationObject tests the same directory and throws before it would read the
			// configuration.
			if (!String.IsNullOrEmpty(sPath) && Directory.Exists(sPath))
			{
				if (null != ApplicationConfiguration)
				{
					ApplicationConfiguration.ReInitialize(sPath, false);
				}
				else
				{
					ApplicationConfiguration = new clsApplicationConfiguration(sPath);
				}
			}
		}
	}




	/// <summary>
	/// Reads app settings on each access with no caching. A missing key makes ToString on null
	/// throw NullReferenceException, and DefaultUserId also throws FormatException when the value
	/// is not a GUID.
	/// </summary>
	public static class Configuration
	{

		/// <summary>
		/// Get the location of the braberen configuration file
		/// </summary>
		public static string BraberenConfigurationFileLocation
		{
			get
			{
				// Appends the Braberen folder to the ParadigmPlus setting, so a setting of D:\Data
				// yields D:\Data\Braberen.
				return Path.Combine(System.Configuration.ConfigurationManager.AppSettings["ParadigmPlus"].ToString(), "Braberen");
			}
		}

		/// <summary>
		/// Get the database connection string to be used when accessing the braberen database
		/// </summary>
		public static string BraberenConnectionString
		{
			get
			{
				return System.Configuration.ConfigurationManager.AppSettings["DSN"].ToString();
			}
		}


		/// <summary>
		/// Get the defaultUserID 
		/// which represents the actual user making the request to ParadigmPlus
		/// </summary>
		public static Guid DefaultUserId
		{
			get
			{
				return new Guid(System.Configuration.ConfigurationManager.AppSettings["DefaultUserId"].ToString());
			}
		}
	}

	/// <summary>
	/// One instance per session with concurrent calls allowed on it; the class has no instance
	/// fields, so concurrent calls share only static configuration and otherwise work on objects
	/// they create themselves.
	/// </summary>
	[ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession, ConcurrencyMode = ConcurrencyMode.Multiple, AddressFilterMode = AddressFilterMode.Any)]
	public class AlveVioWebService : IAlveVioWebService
	{

		/// <summary>
		/// Touches neither the database nor the configuration, so it only shows that calls are
		/// being dispatched.
		/// </summary>
		public bool IsAlive()
		{
			return true;
		}


		/// <summary>
		/// Get the available delivery zones for a shipping address
		/// </summary>
		/// <param name="param">Contain input for a database function to look up delivery zones
		///  for a given shipping address.</param>
		/// <returns>Return the available delivery zones for the given shipping address</returns>
		public FenveTor.GetDeliveryZoneResponse GetDeliveryZones(FenveTor.GetDeliveryZoneInputParam param)
		{

			try
			{
				// The using block disposes the connection even when the lookup throws.
				using (SqlConnection cxn = WebServiceStatic.GetOpenBraberenConnection())
				{
					FenveTor.GetDeliveryZoneResponse retValue = new FenveTor.GetDeliveryZoneResponse();
					// Copied into a local because a property cannot be passed by ref; the lookup
					// may rewrite it, and the rewritten value goes back to the caller.
					String clientIntegrationId = param.ClientIntegrationID;
					retValue.ClientDeliveryZones = CustomRemoteDataAccess.GetDeliveryZones(param.ClientShipAddressID, ref clientIntegrationId, param.UserId, cxn);
					retValue.ClientIntegrationID = clientIntegrationId;
					// BaseUtcOffset excludes daylight saving, so while summer time is in effect it
					// differs from the current local offset by the adjustment.
					retValue.ServerTimeZoneUtcOffset = System.TimeZoneInfo.Local.BaseUtcOffset;
					retValue.ServiceReturnCode = ReturnCodes.Success;
					return retValue;
				}
			}
			catch (Exception e)
			{
				// Any failure, including a null param, yields Exception with the full exception
				// text.
				return new GetDeliveryZoneResponse()
				{
					ServiceReturnCode = ReturnCodes.Exception,
					ReturnCodeDetails = e.ToString()
				};
			}
		}

		#region alveVioDeliveryDateService
		/// <summary>
		/// Update the last update check time stamp for the given user. A member of the user info return from a central point call.
		/// This time stamp is used to determine whether the user info table should be updated.
		/// </summary>
		/// <param name="param">the parameters need to execute the stored procedure that updated the lastup date check date</param>
		/// <returns>Return 'SetLastUpdateCheckResponse' to indicate success or fail.</returns>
		public FenveTor.SetLastUpdateCheckResponse SetLastUpdateCheck(FenveTor.LastUpdateCheckInputParam param)
		{
			FenveTor.SetLastUpdateCheckResponse retVal = new SetLastUpdateCheckResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;
			try
			{
				using (SqlConnection cxn = WebServiceStatic.GetOpenBraberenConnection())
				{
					CustomRemoteDataAccess.SetLastUpdateCheck(param.UserId, param.ClientIntegrationId, cxn);
					// Reached only if the data access call returned without throwing.
					retVal.ServiceReturnCode = ReturnCodes.Success;
				}
			}
			catch (Exception e)
			{
				retVal.ServiceReturnCode = ReturnCodes.Exception;
				retVal.ReturnCodeDetails = e.ToString();
			}

			return retVal;
		}

		/// <summary>
		/// Updates the confirmed delivery date of a quote given a quoteId. 
		/// </summary>
		/// <param name="param">SetConfirmedDeliveryDateParameters contains the quoteId and the confirmed delivery date for the quote</param>
		/// <returns>Return 'SetLastUpdateCheckResponse' to indicate success or failure.</returns>
		public FenveTor.SetLastUpdateCheckResponse SetConfirmedDeliveryDate(FenveTor.SetConfirmedDeliveryDateParameters param)
		{
			var retVal = new SetLastUpdateCheckResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;

			// These checks return before any database work; an empty quote ID is reported as
			// QuoteNotFound, a null date as Exception.
			if (param.QuoteId == Guid.Empty)
			{
				retVal.ServiceReturnCode = ReturnCodes.QuoteNotFound;
				retVal.ReturnCodeDetails = "You must pass in valid quoteId.";
				return retVal;
			}

			// Only null is rejected; an empty or malformed date string is written into the quote
			// unchanged.
			if (param.ConfirmedDeliveryDate == null)
			{
				retVal.ServiceReturnCode = ReturnCodes.Exception;
				retVal.ReturnCodeDetails = "ConfirmedDeliveryDate cannot be null.";
				return retVal;
			}

			try
			{
				// Runs as the configured default user, not a caller-supplied one. The private
				// method catches failures around load and save itself, so this catch handles
				// errors raised before that, such as building the application object, checking
				// existence or taking the lock; the private method's response replaces this one.
				retVal = SetConfirmedDeliveryDatePrivate(param.QuoteId, Configuration.DefaultUserId, param.ConfirmedDeliveryDate);
			}
			catch (Exception e)
			{
				retVal.ServiceReturnCode = ReturnCodes.Exception;
				retVal.ReturnCodeDetails = e.Message;
			}

			return retVal;
		}

		/// <summary>
		/// Builds an application object for the quote's client, then checks the quote exists and
		/// takes an exclusive lock before touching it. UnlockQuote sits in the finally that follows
		/// a successful lock, so it runs whether the edit succeeds or throws, and it is never
		/// called when the lock attempt fails.
		/// </summary>
		private FenveTor.SetLastUpdateCheckResponse SetConfirmedDeliveryDatePrivate(Guid quoteId, Guid userId, String confirmedDeliverydate)
		{
			FenveTor.SetLastUpdateCheckResponse retVal = new SetLastUpdateCheckResponse();
			FenveTor.ServiceReturnCodeWrapper wrapper = new ServiceReturnCodeWrapper();
			clsApplicationObject appObject = WebServiceStatic.GetApplicationObject(quoteId, userId);

			if (appObject.RemoteDataAccessSQL.QuoteExists(quoteId))
			{
				if (appObject.RemoteDataAccessSQL.LockQuoteExclusive(quoteId, userId))
				{
					try
					{
						// Load the quote
						SimpleQuoteOperations sqo = WebServiceStatic.CreateSimpleQuoteOperations(appObject);
						clsQuotation q = LoadQuote(quoteId, appObject, sqo);
						// If the header XML is blank or the path matches no node, the quote is
						// still saved unchanged and Success is returned.
						UpdateCustomQuoteHeaderField(q, "QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/ConfirmedDeliveryDate", confirmedDeliverydate);
						// Save
						sqo.SaveQuote(q, true, false);
						// Runs only after SaveQuote returned, so flags and the download message
						// are not posted when the save throws.
						UpdateQuoteFlagsAndPostDownloadMessage(quoteId, appObject.RemoteDataAccessSQL);
						retVal.ServiceReturnCode = ReturnCodes.Success;
					}
					catch (Exception ex)
					{
						retVal.ServiceReturnCode = ReturnCodes.Exception;
						retVal.ReturnCodeDetails = ex.Message;
					}
					finally
					{
						appObject.RemoteDataAccessSQL.UnlockQuote(quoteId, userId);
					}
				}
				else
				{
					retVal.ServiceReturnCode = ReturnCodes.QuoteAlreadyLocked;
					retVal.ReturnCodeDetails = "The quote is locked";
				}
			}
			else
			{
				// quote does not exist
				retVal.ServiceReturnCode = ReturnCodes.QuoteNotFound;
				retVal.ReturnCodeDetails = "The given quote ID was not found in the database.";
			}

			return retVal;
		}

		/// <summary>
		/// Loads the quote with its lines but skips unit configurations, drawings and the locking
		/// check, which the caller's exclusive lock already covers.
		/// </summary>
		private clsQuotation LoadQuote(Guid quoteId, clsApplicationObject appObject, SimpleQuoteOperations sqo)
		{
			clsQuotation retQuote = new clsQuotation(null, null, null);
			LineLoadingOptions lineLoadingOptions = new LineLoadingOptions()
			{
				CheckLocking = false,
				LoadQuoteWithoutLines = false,
				LoadUnitConfigurations = false,
				SkipLoadingUnitDrawings = true
			};
			sqo.LoadQuote(quoteId, ref retQuote, lineLoadingOptions);
			return retQuote;
		}

		/// <summary>
		/// The field is an XPath evaluated from the root element, so it must start below the root:
		/// QuoteHeaderData/QuoteHeader/... matches root/QuoteHeaderData/QuoteHeader/.... Only the
		/// first match changes, and the XML is written back only when a match exists; a root with
		/// no child nodes leaves the quote untouched. Invalid XML makes LoadXml throw, which the
		/// caller reports as Exception.
		/// </summary>
		private static void UpdateCustomQuoteHeaderField(clsQuotation quote, string field, string value)
		{
			if (quote == null) { return; }
			if (quote.QuoteHeader == null) { return; }
			if (string.IsNullOrWhiteSpace(quote.QuoteHeader.QuoteHeaderXML)) { return; }
			string quoteHeaderXml = quote.QuoteHeader.QuoteHeaderXML;
			XmlDocument document = new XmlDocument();
			document.LoadXml(quoteHeaderXml);
			XmlNode documentElement = document.DocumentElement;
			if (documentElement != null && documentElement.ChildNodes.Count > 0)
			{
				XmlNode customFieldNode = (documentElement).SelectSingleNode(field);
				if (customFieldNode != null)
				{
					customFieldNode.InnerText = value;
					// OuterXml of the root element leaves out any XML declaration the original
					// string had.
					quote.QuoteHeader.QuoteHeaderXML = (documentElement).OuterXml;
				}
			}
		}

		private void UpdateQuoteFlagsAndPostDownloadMessage(Guid quoteId, ARemoteDataAccessSQL dataContext)
		{
			// The timestamp comes from dataContext.GetServerTime rather than this machine's clock,
			// and the source text is the fixed string given.
			dataContext.SetLastUpdateTime(quoteId, dataContext.GetServerTime(), "Source not set");
			dataContext.PostDownloadQuoteMessage(quoteId);
			dataContext.UpdateLastQuoteHeaderChange(quoteId);
		}

		#endregion

		#region ClientPrepay

		/// <summary>
		/// The session ID from the message header must be valid before any data is read. A failure
		/// returns ServerCouldNotProccessRequest with no details, and PrepayStatusResult stays
		/// false.
		/// </summary>
		[WebInvoke(BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public GetClientPrepayStatusResponse GetClientPrepayStatus(GetClientPrepayStatusParameters param)
		{
			GetClientPrepayStatusResponse retVal = new GetClientPrepayStatusResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;
			retVal.PrepayStatusResult = false;

			if (CommonLibraryWCF.ValidSessionID(ZALDETIAMessageHeaderWCF.GetSessionID(), true))
			{
				try
				{
					// Built with an empty quote ID, so the client is resolved from the default
					// user alone.
					clsApplicationObject appObject = WebServiceStatic.GetApplicationObject();
					retVal.PrepayStatusResult = appObject.RemoteDataAccessSQL.GetPrepayStatus(param.ClientID);
					retVal.ServiceReturnCode = ReturnCodes.Success;
				}
				catch
				{
					retVal.ServiceReturnCode = ReturnCodes.ServerCouldNotProccessRequest;
				}
			}
			else
			{
				retVal.ServiceReturnCode = ReturnCodes.InvalidSession;
			}

			return retVal;
		}
		#endregion

		#region WorkflowActions

		/// <summary>
		/// Writes through the application object's SQL Server connection string, not the Braberen
		/// connection string used by most other operations here; failures carry no details.
		/// </summary>
		[WebInvoke(BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public UpdateWFTriggersResponse UpdateWFTriggers(UpdateWFTriggersParameters param)
		{
			UpdateWFTriggersResponse retVal = new UpdateWFTriggersResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;

			if (CommonLibraryWCF.ValidSessionID(ZALDETIAMessageHeaderWCF.GetSessionID(), true))
			{
				try
				{

					clsApplicationObject appObject = WebServiceStatic.GetApplicationObject();
					CustomRemoteDataAccess.UpdateWFTriggers(param.QuoteID, param.Triggers, appObject.AppConfig.SQLServerConnectionString);
					retVal.ServiceReturnCode = ReturnCodes.Success;
				}
				catch
				{
					retVal.ServiceReturnCode = ReturnCodes.ServerCouldNotProccessRequest;
				}
			}
			else
			{
				retVal.ServiceReturnCode = ReturnCodes.InvalidSession;
			}

			return retVal;
		}
		/// <summary>
		/// Returns Success with an empty string when no workflow with a positive ID comes back, so
		/// callers must check the string as well as the code. A null data access object gives
		/// Exception with no details.
		/// </summary>
		[WebInvoke(BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public GetWorkflowResponse GetWorkflow(GetWorkflowParameters param)
		{
			GetWorkflowResponse retVal = new GetWorkflowResponse();
			if (CommonLibraryWCF.ValidSessionID(ZALDETIAMessageHeaderWCF.GetSessionID(), true))
			{
				try
				{
					clsApplicationObject appObject = WebServiceStatic.GetApplicationObject();

					if (appObject.RemoteDataAccessSQL != null)
					{
						string workflowSerializedString = string.Empty;
						Workflow workflow = appObject.RemoteDataAccessSQL.GetWorkflow(param.WorkflowID);

						if (workflow != null && workflow.WorkflowID > 0)
						{
							workflowSerializedString = workflow.GetSerialization();
						}

						retVal.WorkflowTemplateString = workflowSerializedString;
						retVal.ServiceReturnCode = ReturnCodes.Success;
					}
					else
					{
						retVal.ServiceReturnCode = ReturnCodes.Exception;
					}
				}
				catch (Exception ex)
				{
					retVal.ServiceReturnCode = ReturnCodes.Exception;
					retVal.ReturnCodeDetails = ex.ToString();
				}


			}
			else
			{
				retVal.ServiceReturnCode = ReturnCodes.InvalidSession;
			}

			return retVal;
		}
		#endregion

		#region QuoteTask

		/// <summary>
		/// The private method catches its own exceptions and its response replaces the Unknown one
		/// created here.
		/// </summary>
		[WebInvoke(BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public GetQuoteTasksForUserResponse GetQuoteTasksForUser(GetQuoteTasksForUserParameters param)
		{
			GetQuoteTasksForUserResponse retVal = new GetQuoteTasksForUserResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;

			try
			{
				retVal = GetQuoteTasksForUserPrivate(param);
			}
			catch (Exception ex)
			{
				retVal.ServiceReturnCode = ReturnCodes.Exception;
				retVal.ReturnCodeDetails = ex.ToString();
			}

			return retVal;
		}

		/// <summary>
		/// Resolves the user's licensed clients first, then passes them with the paging and filter
		/// inputs to the quote task query on the Braberen database. A null param throws inside the
		/// try and yields ServerCouldNotProccessRequest with the exception message.
		/// </summary>
		public GetQuoteTasksForUserResponse GetQuoteTasksForUserPrivate(GetQuoteTasksForUserParameters param)
		{
			GetQuoteTasksForUserResponse retVal = new GetQuoteTasksForUserResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;

			try
			{
				clsApplicationObject appObject = WebServiceStatic.GetApplicationObject();
				// LicensedModules.None is passed as its name string.
				NameGUIDList licensedClientList = SolvaNor.SolvaNor.GetLicensedClientsForUser(appObject,
																				param.UserID, param.Manufacturer,
																				LicensedModules.None.ToString());

				retVal.QuoteTasks = CustomRemoteDataAccess.GetQuoteTasksForUser(	param.UserID,
																				param.Manufacturer,
																				param.GroupIDs,
																				param.ShowInactive,
																				param.ShowFinished,
																				param.StartIndex,
																				param.PageLength,
																				param.SortOption,
																				licensedClientList,
																				param.CustomFields,
																				Configuration.BraberenConnectionString);

				retVal.ServiceReturnCode = ReturnCodes.Success;
			}
			catch (Exception ex)
			{
				retVal.ServiceReturnCode = ReturnCodes.ServerCouldNotProccessRequest;
				retVal.ReturnCodeDetails = ex.Message;
			}
			return retVal;
		}
		#endregion //QuoteTask


		#region ProcessQueue
		/// <summary>
		/// Webservice method to insert a quote into the Process Queue
		/// </summary>
		/// <returns>Status/return code. Inserts do not return a result. Only errors are return
		/// either a Exception (something bad happened) or a ServerCouldNotProccessRequest (somethings bad happened)</returns>
		public InsertIntoProcessQueueResponse InsertIntoProcessQueue(InsertIntoProcessQueueParameters param)
		{
			InsertIntoProcessQueueResponse retVal = new InsertIntoProcessQueueResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;

			if (CommonLibraryWCF.ValidSessionID(ZALDETIAMessageHeaderWCF.GetSessionID(), true))
			{
				try
				{
					using (SqlConnection cxn = WebServiceStatic.GetOpenBraberenConnection())
					{
						CustomRemoteDataAccess.InsertIntoProcessQueue(param.ID, param.QuoteID, cxn);
					}
					retVal.ServiceReturnCode = ReturnCodes.Success;
				}
				catch
				{
					retVal.ServiceReturnCode = ReturnCodes.ServerCouldNotProccessRequest;
				}
			}
			else
			{
				retVal.ServiceReturnCode = ReturnCodes.InvalidSession;
			}

			return retVal;
		}

		/// <summary>
		/// Deletes the given Item from the process queue, when it is completed
		/// </summary>
		/// <param name="param">Process queue input parameters</param>
		/// <returns>Return code/Status. Deletes do not retune a result. Only errors are return
		/// either a Exception (something bad happened) or a ServerCouldNotProccessRequest (somethings bad happened)</returns>
		public DeleteProcessQueueResponse DeleteProcessQueue(DeleteProcessQueueParameters param)
		{
			DeleteProcessQueueResponse retVal = new DeleteProcessQueueResponse();
			retVal.ServiceReturnCode = ReturnCodes.Unknown;

			if (CommonLibraryWCF.ValidSessionID(ZALDETIAMessageHeaderWCF.GetSessionID(), true))
			{
				try
				{
					using (SqlConnection cxn = WebServiceStatic.GetOpenBraberenConnection())
					{
						CustomRemoteDataAccess.DeleteProcessQueue(param.ID, cxn);
					}
					retVal.ServiceReturnCode = ReturnCodes.Success;
				}
				catch
				{
					retVal.ServiceReturnCode = ReturnCodes.ServerCouldNotProccessRequest;
				}
			}
			else
			{
				retVal.ServiceReturnCode = ReturnCodes.InvalidSession;
			}

			return retVal;
		}

		#endregion //ProcessQueue
	}

	/// <summary>
	/// Helpers shared by the service operations; each call creates new objects, and callers own the
	/// returned connections and must dispose them.
	/// </summary>
	public static class WebServiceStatic
	{
		internal static SqlConnection GetOpenBraberenConnection()
		{
			return GetAndOpenConnection(Configuration.BraberenConnectionString);
		}
		/// <summary>
		/// Opens before returning, so a bad connection string or unreachable server throws here and
		/// the caller's using block never starts.
		/// </summary>
		private static SqlConnection GetAndOpenConnection(string ConnectionString)
		{
			SqlConnection retVal = new SqlConnection(ConnectionString);
			retVal.Open();
			return retVal;
		}

		internal static SimpleQuoteOperations CreateSimpleQuoteOperations(clsApplicationObject appObject)
		{
			SimpleQuoteOperations sqo = new SimpleQuoteOperations(appObject);
			sqo.DisablePopUps = true;
			return sqo;
		}

		/// <summary>
		/// Supplies an empty quote ID to the overload below.
		/// </summary>
		internal static clsApplicationObject GetApplicationObject()
		{
			return GetApplicationObject(Guid.Empty);
		}

		/// <summary>
		/// Pairs the configured default user with the client the database resolves for that user
		/// and quote, passing 90 to ObtainClient as given; the connection is closed before the
		/// application object is built.
		/// </summary>
		internal static clsApplicationObject GetApplicationObject(Guid quoteID)
		{
			Guid clientID = Guid.Empty;
			Guid userID = Configuration.DefaultUserId;

			using (SqlConnection cxn = GetOpenBraberenConnection())
			{
				clientID = CustomRemoteDataAccess.ObtainClient(userID, quoteID, cxn, 90);
			}

			return GetApplicationObjectPrivate(userID, clientID);
		}

		/// <summary>
		/// Same as the overload above but with the user chosen by the caller;
		/// SetConfirmedDeliveryDate passes the configured default user, so both paths resolve the
		/// same user there.
		/// </summary>
		internal static clsApplicationObject GetApplicationObject(Guid quoteID, Guid userId)
		{
			Guid clientID = Guid.Empty;
			using (SqlConnection cxn = GetOpenBraberenConnection())
			{
				clientID = CustomRemoteDataAccess.ObtainClient(userId, quoteID, cxn, 90);
			}
			return GetApplicationObjectPrivate(userId, clientID);
		}

		private static clsApplicationObject GetApplicationObjectPrivate(Guid userID, Guid clientID)
		{
			clsApplicationObject appObject = CreateApplicationObject(userID, clientID);
			ApplicationObjectWrapper appObjectWrapper = new ApplicationObjectWrapper(appObject, userID, clientID);
			return appObject;
		}

		/// <summary>
		/// Every call builds a new application object around the configuration held by
		/// ApplicationConfigurationWrapper. The steps run in the order shown: static variables,
		/// then remote SQL access, then loading the user for the given client. A missing Braberen
		/// directory throws instead.
		/// </summary>
		private static clsApplicationObject CreateApplicationObject(Guid userID, Guid clientID)
		{
			string pubPath = Configuration.BraberenConfigurationFileLocation;
			if (Directory.Exists(pubPath))
			{
				ApplicationObjectCreationParams appObjectCreationParams = new ApplicationObjectCreationParams()
				{
					AppConfig = ApplicationConfigurationWrapper.ApplicationConfiguration,
					AppPath = pubPath,
					SkipLocalDataAccessInitialization = true,
					FromWebService = true
				};

				clsApplicationObject appObject = new clsApplicationObject(appObjectCreationParams);

				appObject.SetStaticVariables();
				appObject.CreateRemoteDataAccessSQL(true);
				appObject.FillUserFromSqlServer(userID, clientID);

				return appObject;
			}

			// The resource message is formatted with the missing path.
			throw new Exception(string.Format(global::FenveTor.Properties.Resources.MissingBraberenDirectory, pubPath));
		}
	}
}
