// Stand-in for the maker's QuoteService (part of the BaseCampWebServices stand-in): the SOAP web
// methods ZALDETIA.RemoteDataAccess calls for the dealer integration, the message thread and the
// quoting client's vendor host (a quote's last update, a quote uploaded),
// answered from the data folder:
//   Users.xml          the users, their password, security, groups and clients (see AutoloaderServices.cs);
//                      a client may hold <ExtraField> children, its extra fields in order
//   <application>\FENMERO_*.ver   the application versions the server holds
//   Quotes\<QuoteID>.xml   each quote in the model's own serialization (clsQuotation.GetSerialization);
//                      UploadQuote writes it, and its file time is the quote's last update
//   Brands.xml         <Brands><Brand ID="n" BackendName=".." DisplayName=".." /></Brands>
//   Messages\<UserID>.txt  the message waiting for a user, handed out once
// The dealer integration flags the server sets go to Remote.log.
using System;
using System.IO;
using System.Linq;
using System.Security;
using System.Xml;

namespace BaseCampWebServices
{
    public partial class Program
    {
        private bool AnswerQuoteService(SoapCall Call)
        {
            XmlElement oReply = Call.Response;
            string sResult = "Success";
            switch (Call.Method)
            {
                case "FillUserClass":
                    XmlElement oSignIn = SignIn(Call);
                    if (oSignIn == null)
                        sResult = "BadUserNameOrPassword";
                    else
                        Add(oReply, "userSerialization", "<User>" + (oSignIn.HasAttribute("ID") ? "<UserID>" + oSignIn.GetAttribute("ID") + "</UserID>" : "") + "<Manufacturer>" + (oSignIn.GetAttribute("Manufacturer") == "true" ? "true" : "false")
                            + "</Manufacturer><SecurityXML>" + SecurityElement.Escape(Security(oSignIn["Security"])) + "</SecurityXML></User>");
                    break;
                case "FillGroupsClass":
                    XmlElement oMember = User(Call["userID"]);
                    if (oMember == null)
                        sResult = "BadUserID";
                    else
                        AddList(oReply, "groupSecurityXMLs", oMember.SelectNodes("Group").Cast<XmlElement>()
                            .Where(g => string.IsNullOrEmpty(Call["groupName"]) || g.GetAttribute("Name") == Call["groupName"]).Select(Security));
                    break;
                case "GetApplicationVersions":
                    XmlElement oVersions = Add(oReply, "versions", null);
                    foreach (string sFile in Applications().Select(ApplicationFolder).Where(Directory.Exists).SelectMany(f => Directory.GetFiles(f, "FENMERO_*.ver")))
                    {
                        XmlElement oVersion = Add(oVersions, "FENMEROApplicationVersion", null);
                        Add(oVersion, "Name", Path.GetFileName(sFile));
                        Add(oVersion, "Version", File.ReadAllText(sFile).Trim());
                    }
                    break;
                case "GetQuoteFromServerUpdatesOnly":
                    XmlDocument oQuote = Quote(Call["quoteID"]);
                    if (oQuote == null)
                        sResult = "QuoteInvalid";
                    else
                    {
                        if (Call["loadLineItems"] != "true")
                            foreach (XmlNode oLine in oQuote.DocumentElement.SelectNodes("LineItemMaster"))
                                oQuote.DocumentElement.RemoveChild(oLine);
                        Add(oReply, "quoteSerialization", oQuote.DocumentElement.OuterXml);
                    }
                    break;
                case "GetClientsForUser":
                    XmlElement oClientsUser = User(Call["userID"]);
                    if (oClientsUser == null)
                        sResult = "BadUserID";
                    else
                    {
                        XmlElement oClients = Add(oReply, "clients", null);
                        foreach (XmlElement oClient in oClientsUser.SelectNodes("Client"))
                            if ((Call["includeInactive"] == "true" || oClient.GetAttribute("Inactive") != "true") && (Call["includeProspects"] == "true" || oClient.GetAttribute("Prospect") != "true"))
                            {
                                XmlElement oNameGUID = Add(oClients, "NameGUID", null);
                                Add(oNameGUID, "ID", oClient.GetAttribute("ID"));
                                Add(oNameGUID, "Name", oClient.GetAttribute("Name"));
                            }
                    }
                    break;
                case "GetBaseCampDealerIntegrationStrayInfo":
                    // The names the quote holds only as IDs: here its client's and its user's, with the client's extra fields.
                    XmlDocument oStrayQuote = Quote(Call.Parameter("input")["QuoteID", SoapCall.NAMESPACE].InnerText);
                    XmlElement oQuoteClient = oStrayQuote == null ? null : Users().SelectMany(u => u.SelectNodes("Client").Cast<XmlElement>())
                        .FirstOrDefault(c => SameGuid(c.GetAttribute("ID"), oStrayQuote.DocumentElement.GetAttribute("ClientID")));
                    if (oQuoteClient == null)
                        sResult = oStrayQuote == null ? "QuoteInvalid" : "ServerError";
                    else
                    {
                        XmlElement oOutput = Add(oReply, "output", null);
                        Add(oOutput, "ClientName", oQuoteClient.GetAttribute("Name"));
                        XmlElement oQuoteUser = User(oStrayQuote.DocumentElement.GetAttribute("UserID"));
                        Add(oOutput, "UserName", oQuoteUser == null ? string.Empty : oQuoteUser.GetAttribute("Name"));
                        AddList(oOutput, "ClientExtraFields", oQuoteClient.SelectNodes("ExtraField").Cast<XmlElement>().Select(f => f.InnerText));
                    }
                    break;
                case "UpdateQuoteDealerIntegrationFlag":
                    if (Quote(Call["quoteID"]) == null)
                    {
                        sResult = "QuoteInvalid";
                        Add(oReply, "error", "Quote " + Call["quoteID"] + " is not on the server.");
                    }
                    else
                        WriteRemoteLog(Call.Method, Call.Arguments());
                    break;
                case "RetrievePPDBBackendInfo":
                    // No product databases are served: the lookups come back as sent, with the brand's names.
                    XmlElement oBrand = Elements("Brands.xml", "Brand").FirstOrDefault(b => b.GetAttribute("ID") == Call["brandID"]);
                    Add(oReply, "filledLookups", Call["lookups"]);
                    AddList(oReply, "versionDetails", new[] { Call["productKnowledgeVersion"], oBrand == null ? string.Empty : oBrand.GetAttribute("BackendName"),
                        oBrand == null ? string.Empty : oBrand.GetAttribute("DisplayName") });
                    break;
                case "GetQuoteLastUpdated":
                    string sQuoteFile = QuoteFile(Call["quoteID"]);
                    if (File.Exists(sQuoteFile))
                    {
                        sResult = "Success_QueryFound";
                        Add(oReply, "lastUpdated", XmlConvert.ToString(File.GetLastWriteTimeUtc(sQuoteFile), XmlDateTimeSerializationMode.Utc));
                    }
                    else
                    {
                        sResult = "NoRecordsFound";
                        Add(oReply, "lastUpdated", XmlConvert.ToString(DateTime.MinValue, XmlDateTimeSerializationMode.Unspecified));
                    }
                    break;
                case "UploadQuote":
                    XmlElement oUploader = User(Call["userID"]);
                    XmlDocument oUploaded = new XmlDocument();
                    if (oUploader == null)
                        sResult = "BadUserID";
                    else
                    {
                        oUploaded.LoadXml(Call["quoteSerialization"]);
                        Directory.CreateDirectory(Path.Combine(m_sDataPath, "Quotes"));
                        oUploaded.Save(QuoteFile(oUploaded.DocumentElement.GetAttribute("QuotationID")));
                    }
                    Add(oReply, "lastServerUpdate", XmlConvert.ToString(DateTime.UtcNow, XmlDateTimeSerializationMode.Utc));
                    break;
                case "GetCurrentMessage":
                    string sMessage = Path.Combine(Path.Combine(m_sDataPath, "Messages"), Call["userID"] + ".txt");
                    if (File.Exists(sMessage))
                    {
                        sResult = "ReturnCodesComplete";
                        Add(oReply, "message", File.ReadAllText(sMessage));
                        File.Delete(sMessage);
                    }
                    break;
                default:
                    return false;
            }
            oReply.PrependChild(oReply.OwnerDocument.CreateElement(Call.Method + "Result", SoapCall.NAMESPACE)).InnerText = sResult;
            return true;
        }

        /// <summary>The security XML an element holds, an empty one where it holds none.</summary>
        private static string Security(XmlElement Holder)
        {
            return Holder == null || string.IsNullOrEmpty(Holder.InnerXml) ? "<ZALDETIASecurity />" : Holder.InnerXml;
        }

        /// <summary>The file the server keeps the quote in, Quotes\<ID>.xml.</summary>
        private string QuoteFile(string QuoteID)
        {
            Guid gQuote;
            return Path.Combine(Path.Combine(m_sDataPath, "Quotes"), (Guid.TryParse(QuoteID, out gQuote) ? gQuote.ToString() : "-") + ".xml");
        }

        /// <summary>The quote's serialization, null where the server holds no such quote.</summary>
        private XmlDocument Quote(string QuoteID)
        {
            string sFile = QuoteFile(QuoteID);
            if (!File.Exists(sFile))
                return null;
            XmlDocument oQuote = new XmlDocument();
            oQuote.Load(sFile);
            return oQuote;
        }
    }
}
