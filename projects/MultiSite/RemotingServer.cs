/*
 * Server side of the link. It reads its port and connection string from RemotingServer.config,
 * registers a TCP channel, publishes CommClientToServer as a singleton under the URI
 * CommClientToServer and subscribes to that class's static events. Incoming messages are raised
 * again as OnUpdateMessageLog and OnMessageReceived and then relayed according to RelayTargets,
 * and registration changes are forwarded as OnClientRegistered and OnClientUnRegistered. Sends
 * look up each client's stored callback delegate and invoke it, which reaches the client's
 * HandleToClient over the channel.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Xml;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Remoting.Channels.Http;

namespace MultiSite {
    public class RemotingServer : IRemotingObject {
        public delegate void ClientRegisteredEventHandler(string ClientID);
        public event UpdateMessageLogEventHandler OnUpdateMessageLog;
        public event MessageReceived OnMessageReceived;
        public event ClientRegisteredEventHandler OnClientRegistered;
        public event ClientRegisteredEventHandler OnClientUnRegistered;

        /// <summary>
        /// A local instance, not the one remoting serves; because the callback dictionary is
        /// static, it still sees every registered client.
        /// </summary>
        private CommClientToServer m_RemotingComm;

        /// <summary>
        /// Listening port from the config; 0 when the file has no port attribute.
        /// </summary>
        private int m_iPort;

        private Configuration m_oConfig;


        public String ConnectionString {
            get { return m_sFENMEROConnectionString; }
        }

        public int Port {
            get { return m_iPort; }
        }

        public string AppPath {
            get { return m_sAppPath; }
        }

        public Configuration Configuration {
            get { return m_oConfig; }
        }

        public Configuration Config {
            get { return m_oConfig; }
        }

        private string m_sAppPath = "";
        private String m_sFENMEROConnectionString = "";

        #region Constructors
        public RemotingServer() {

            RemotingServerContructor(null);
        }
        public RemotingServer(string InstallPath) {
            RemotingServerContructor(InstallPath);
        }

        /// <summary>
        /// Configuration receives the original InstallPath rather than the resolved m_sAppPath, so
        /// when it is null Configuration finds its own directory from its assembly. m_oConfig is
        /// built before InitRemoting, which uses it to log channel errors.
        /// </summary>
        private void RemotingServerContructor(string InstallPath) {
            m_sAppPath = InstallPath;
            LoadConfigs();
            m_oConfig = new Configuration(InstallPath);
            InitRemoting();
        }

        /// <summary>
        /// Detaches the three static event handlers attached in InitRemoting.
        /// </summary>
        ~RemotingServer() {
            CommClientToServer.CommClientToServerEvent -= new RemotingCommEventHandler(CommClientToServer_CommClientToServerEvent);
            CommClientToServer.OnClientRegistered -= new RemotingClientRegistered(CommClientToServer_OnClientRegistered);
            CommClientToServer.OnClientUnRegistered -= new RemotingClientRegistered(CommClientToServer_OnClientUnRegistered);
        }
        #endregion


        /// <summary>
        /// Same lookup as the client: RemotingServer.config in the app directory or its parent,
        /// with the first attribute of each element as the key. Only port and wtsconnectionstring
        /// are used.
        /// </summary>
        private void LoadConfigs() {
            if (m_sAppPath == null || m_sAppPath.Length == 0) {
                m_sAppPath = typeof(RemotingServer).Assembly.Location;
                m_sAppPath = Path.GetDirectoryName(m_sAppPath);
            }

            string sConfigFile = m_sAppPath + @"\RemotingServer.config";
            if (!File.Exists(sConfigFile)) {
                sConfigFile = m_sAppPath + @"\..\RemotingServer.config";
            }

            if (File.Exists(sConfigFile)) {
                FileStream oStreamFile = new FileStream(sConfigFile, FileMode.Open, FileAccess.Read);

                XmlDocument oXmlDoc = new XmlDocument();
                try {
                    oXmlDoc.Load(oStreamFile);
                } finally {
                    oStreamFile.Close();
                }

                foreach (XmlNode xnode in oXmlDoc.DocumentElement.ChildNodes) {
                    if (xnode.NodeType == XmlNodeType.Element && xnode.Attributes.Count > 0) {

                        XmlAttribute xaKey = xnode.Attributes[0];
                        string sKey = xaKey.Name.ToLower();
                        String sValue = xaKey.Value;
                        switch (xaKey.Name.ToLower()) {
                            case "port":
                                m_iPort = Convert.ToInt32(sValue); break;
                            case "wtsconnectionstring":
                                m_sFENMEROConnectionString = sValue; break;
                            default:
                                continue;
                        }
                    }
                }

            }
        }

        /// <summary>
        /// The binary formatter is set to TypeFilterLevel.Full so that client callback delegates
        /// and object references in incoming calls can be deserialized. A failed channel
        /// registration is only logged, and the service type is still registered.
        /// </summary>
        private void InitRemoting() {
            m_RemotingComm = new CommClientToServer();

            BinaryServerFormatterSinkProvider provider2 = new BinaryServerFormatterSinkProvider();
            provider2.TypeFilterLevel = TypeFilterLevel.Full;

            System.Collections.IDictionary props = new Hashtable();
            props["port"] = m_iPort;

            try {
                ChannelServices.RegisterChannel(new TcpChannel(props, null, provider2), false);
            } catch (System.Exception exc) {
                m_oConfig.LogError(exc.Message + Environment.NewLine + exc.StackTrace);

            }
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(CommClientToServer), "CommClientToServer", System.Runtime.Remoting.WellKnownObjectMode.Singleton);

            CommClientToServer.CommClientToServerEvent += new RemotingCommEventHandler(CommClientToServer_CommClientToServerEvent);
            CommClientToServer.OnClientRegistered += new RemotingClientRegistered(CommClientToServer_OnClientRegistered);
            CommClientToServer.OnClientUnRegistered += new RemotingClientRegistered(CommClientToServer_OnClientUnRegistered);
        }

        private void CommClientToServer_OnClientUnRegistered(string ClientID) {
            if (OnClientUnRegistered != null) {
                OnClientUnRegistered(ClientID);
            }
        }

        private void CommClientToServer_OnClientRegistered(string ClientID) {
            if (OnClientRegistered != null) {
                OnClientRegistered(ClientID);
            }
        }

        /// <summary>
        /// Notifies listeners first, then relays. With "*", a new message from "server" goes to
        /// every registered client, the sender included, and byte data is preferred over text.
        /// Otherwise a list such as "A;B" is split on ';' and the original CommArgs is forwarded,
        /// keeping the sender's ID.
        /// </summary>
        private void CommClientToServer_CommClientToServerEvent(CommArgs e) {
            if (OnUpdateMessageLog != null)
                OnUpdateMessageLog(e.Value);
            if (OnMessageReceived != null)
                OnMessageReceived(e);

            //Relay message to other clients
            if (e.RelayTargets != null && e.RelayTargets.Length > 0) {
                if(e.RelayTargets == "*") {
                    if (e.ByteArray != null)
                        SendMessageToAllClients(e.MessageType, e.ByteArray);
                    else
                        SendMessageToAllClients(e.MessageType, e.Value);

                } else {
                    SendMessageToClients(new List<string>(e.RelayTargets.Split(';')), e);
                }

            }
        }


        #region ServerSend Functions
        /// <summary>
        /// Takes the IDs from the ClientCallbacks snapshot, so registrations during the send do not
        /// affect the loop.
        /// </summary>
        public bool SendMessageToAllClients(CommArgs.MessageTypeEnum msgtype, string Message) {
            List<string> ClientIDs = new List<string>();
            foreach (string ClientID in m_RemotingComm.ClientCallbacks.Keys) {
                ClientIDs.Add(ClientID);
            }

            return SendMessageToClients(ClientIDs, msgtype, Message);
        }

        public bool SendMessageToAllClients(CommArgs.MessageTypeEnum msgtype, byte[] Message) {
            List<string> ClientIDs = new List<string>();
            foreach (string ClientID in m_RemotingComm.ClientCallbacks.Keys) {
                ClientIDs.Add(ClientID);
            }

            return SendMessageToClients(ClientIDs, msgtype, Message);
        }

        #region Shortcut Functions
        /// <summary>
        /// "*" means all registered clients; any other value is a single ID.
        /// </summary>
        public bool SendMessageToClients(String ClientID, CommArgs.MessageTypeEnum msgtype, String Message) {
            if(ClientID == "*") {
                return SendMessageToAllClients(msgtype, Message);
            }
            List<String> ClientIDs = new List<string>();
            ClientIDs.Add(ClientID);
            return SendMessageToClients(ClientIDs, msgtype, Message);
        }
        public bool SendMessageToClients(List<string> ClientIDs, CommArgs.MessageTypeEnum msgtype, string Message) {
            return SendMessageToClients(ClientIDs, new CommArgs(msgtype, Message, "server", ""));
        }

        public bool SendMessageToClients(string ClientID, CommArgs.MessageTypeEnum msgtype, byte[] Message) {
            if (ClientID == "*") {
                return SendMessageToAllClients(msgtype, Message);
            }
            List<String> ClientIDs = new List<string>();
            ClientIDs.Add(ClientID);
            return SendMessageToClients(ClientIDs, msgtype, Message);
        }

        public bool SendMessageToClients(List<string> ClientIDs, CommArgs.MessageTypeEnum msgtype, byte[] Message) {
            return SendMessageToClients(ClientIDs, new CommArgs(msgtype, Message, "server", ""));
        }
        #endregion

        /// <summary>
        /// Returns true in every case. An ID without a registered callback is only logged, and the
        /// remaining IDs are still tried. An exception from a callback invocation ends the loop and
        /// propagates.
        /// </summary>
        private bool SendMessageToClients(List<string> ClientIDs, CommArgs args) {

            foreach (string ClientID in ClientIDs) {
                RemotingCommEventHandler callback = m_RemotingComm.GetClientCallback(ClientID);
                if (callback != null) {
                    callback(args);
                } else {
                    m_oConfig.LogError("Could not send message to client: " + ClientID);
                }
            }
            return true;
        }
        #endregion
    }

}
