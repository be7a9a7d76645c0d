using System;
using System.Text;
using System.Xml;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;
using ZALDETIA.Versioning;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>
    /// The client's data access through the quote web service at RemoteServer1 + QuoteService of
    /// the application's configuration, for the signed-in user. Only the members the built files
    /// call are here.
    /// </summary>
    public partial class RemoteDataAccess
    {
        private clsApplicationConfiguration m_oAppConfig;
        private clsUser m_oUser;

        public RemoteDataAccess(clsApplicationConfiguration oAppConfig, clsUser oUser)
        {
            m_oAppConfig = oAppConfig;
            m_oUser = oUser;
        }

        private sQuoteService.QuoteService CreateQuoteService()
        {
            return new sQuoteService.QuoteService(m_oAppConfig.RemoteServer1 + m_oAppConfig.QuoteService);
        }

        /// <summary>
        /// Asks the server for the message waiting for this machine and user.
        /// </summary>
        public ReturnCodes DoGetCurrentMessage(Guid gMachineID, Guid gUserID, ref string sMessage)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetCurrentMessage(gMachineID, gUserID, ref sMessage);
            }
        }

        /// <summary>
        /// Signs the user in with its UserName, Password and UserID and, when the service accepts them,
        /// loads the user's details (manufacturer, security XML) into it.
        /// </summary>
        public ReturnCodes FillUserClass()
        {
            string sUser = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.FillUserClass(m_oUser.UserName, m_oUser.Password, m_oUser.UserID, ref sUser);
            }
            if (eResult == ReturnCodes.Success)
            {
                m_oUser.LoadSerialization(sUser);
            }
            return eResult;
        }

        /// <summary>Fills the list with the groups of the user (only the named one unless GroupName is null), each with its security XML.</summary>
        public ReturnCodes FillGroupsClass(ref GroupList Groups, Guid UserID, string GroupName)
        {
            string[] aSecurityXMLs = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.FillGroupsClass(UserID, GroupName, ref aSecurityXMLs);
            }
            if (eResult == ReturnCodes.Success)
            {
                foreach (string sSecurityXML in aSecurityXMLs ?? new string[0])
                {
                    Groups.Add(new Group { SecurityXML = sSecurityXML });
                }
            }
            return eResult;
        }

        /// <summary>The versions the server holds of the application's version files; empty when it can't tell.</summary>
        public FENMEROApplicationVersions ApplicationVersions
        {
            get
            {
                FENMEROApplicationVersion[] aVersions = null;
                FENMEROApplicationVersions oVersions = new FENMEROApplicationVersions();
                using (sQuoteService.QuoteService oService = CreateQuoteService())
                {
                    if (oService.GetApplicationVersions(ref aVersions) == ReturnCodes.Success && aVersions != null)
                    {
                        oVersions.AddRange(aVersions);
                    }
                }
                return oVersions;
            }
        }

        /// <summary>
        /// Gets the quote from the server, less the drawings, unit configurations and attachments the
        /// comparisons say the client holds; HeldQuoteSerialization is the quote the client has, null
        /// for none. The quote comes as its serialization and its header XML (none: the header its
        /// serialization carries stays); the server's log is handed back in Log.
        /// </summary>
        public ReturnCodes GetQuoteFromServerUpdatesOnly(Guid QuoteID, ref clsQuotation Quote, ref string Log, bool LoadLineItems, string HeldQuoteSerialization,
            string DrawingComparison, string UnitConfigurationComparison, AttachmentHashCodeList AttachmentHashCodes)
        {
            string sQuote = null;
            string sHeader = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.GetQuoteFromServerUpdatesOnly(QuoteID, LoadLineItems, HeldQuoteSerialization, DrawingComparison, UnitConfigurationComparison,
                    AttachmentHashCodes.ConvertAll(a => a.HashCode).ToArray(), ref sQuote, ref sHeader, ref Log);
            }
            if (eResult == ReturnCodes.Success)
            {
                Quote = new clsQuotation();
                Quote.LoadSerialization(sQuote);
                if (sHeader != null)
                {
                    Quote.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = sHeader };
                }
            }
            return eResult;
        }

        /// <summary>
        /// Whether the server answers at RemoteServer1 + the service's path (SecureService, say):
        /// any HTTP answer within ten seconds counts.
        /// </summary>
        public bool HaveServerConnection(string ServicePath)
        {
            try
            {
                System.Net.HttpWebRequest oRequest = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(m_oAppConfig.RemoteServer1 + ServicePath);
                oRequest.Timeout = 10000;
                using (oRequest.GetResponse())
                {
                }
                return true;
            }
            catch (System.Net.WebException e)
            {
                return e.Response != null;
            }
            catch (UriFormatException)
            {
                return false;
            }
        }

        /// <summary>When the server's copy of the quote was last updated (Success_QueryFound; NoRecordsFound when it has none).</summary>
        public ReturnCodes GetQuoteLastUpdated(Guid QuoteID, ref DateTime LastUpdated)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetQuoteLastUpdated(QuoteID, ref LastUpdated);
            }
        }

        /// <summary>Sends the user's copy of the quote to the server, which keeps it; LastServerUpdate comes back as the server's time of it.</summary>
        public ReturnCodes UploadQuote(clsQuotation Quote, ref DateTime LastServerUpdate)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.UploadQuote(m_oUser.UserID, Quote.GetSerialization(), ref LastServerUpdate);
            }
        }

        /// <summary>Asks the server whether, and why, the quote is locked; the reason comes back in Reason.</summary>
        public ReturnCodes IsQuoteLocked(Guid QuoteID, ref int Reason)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.IsQuoteLocked(QuoteID, ref Reason);
            }
        }

        /// <summary>The clients the user may work with.</summary>
        public ReturnCodes GetClientsForUser(Guid UserID, bool IncludeInactive, bool IncludeProspects, ref NameGUIDList Clients)
        {
            NameGUID[] aClients = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.GetClientsForUser(UserID, IncludeInactive, IncludeProspects, ref aClients);
            }
            Clients = new NameGUIDList(aClients ?? new NameGUID[0]);
            return eResult;
        }

        public ReturnCodes GetBaseCampDealerIntegrationStrayInfo(BaseCampDealerIntegrationStrayInfoInput Input, ref BaseCampDealerIntegrationStrayInfoOutput Output)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetBaseCampDealerIntegrationStrayInfo(Input, ref Output);
            }
        }

        /// <summary>Sets the quote's dealer integration flag for the user; the server's error text comes back in Error.</summary>
        public ReturnCodes UpdateQuoteDealerIntegrationFlag(Guid UserID, Guid QuoteID, int Flag, ref string Error)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.UpdateQuoteDealerIntegrationFlag(UserID, QuoteID, Flag, ref Error);
            }
        }

        /// <summary>
        /// Has the server fill in the backend and display names of the lookups collected in
        /// DatabaseInfo for the brand's product knowledge version, and gives the version's details
        /// (index 1 the brand's backend name, 2 its display name).
        /// </summary>
        public ReturnCodes RetrievePPDBBackendInfo(int BrandID, int ProductKnowledgeVersion, BrandParadigmPlusVersionDatabaseInfo DatabaseInfo, ref string[] VersionDetails)
        {
            StringBuilder oLookups = new StringBuilder();
            using (XmlWriter oWriter = XmlWriter.Create(oLookups, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                oWriter.WriteStartElement("Infos");
                foreach (BrandedParadigmPlusDatabaseInfo oInfo in DatabaseInfo.DatabaseInfosFlat)
                {
                    oInfo.GetSerialization(oWriter, false);
                }
                oWriter.WriteEndElement();
            }
            string sFilled = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.RetrievePPDBBackendInfo(BrandID, ProductKnowledgeVersion, oLookups.ToString(), ref sFilled, ref VersionDetails);
            }
            if (eResult == ReturnCodes.Success && !string.IsNullOrEmpty(sFilled))
            {
                XmlDocument oFilled = new XmlDocument();
                oFilled.LoadXml(sFilled);
                foreach (XmlNode oInfoNode in oFilled.DocumentElement.SelectNodes("Info"))
                {
                    BrandedParadigmPlusDatabaseInfo.ProcessSerialization(oInfoNode, DatabaseInfo);
                }
            }
            return eResult;
        }
    }
}
