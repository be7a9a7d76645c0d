/*
 * Client side of a TCP remoting link. At construction it reads settings from RemotingClient.config
 * and builds a Configuration for error logging. It then registers a TCP channel, gets a proxy to
 * the server's CommClientToServer endpoint and registers a local CommServerToClient callback under
 * the client ID. Each send first calls InitRemoting again, which does nothing while
 * m_RemotingInitialized is true; a socket failure clears that flag, so the next send rebuilds the
 * channel, proxy and callback. Messages that arrive through the callback object are raised again
 * as OnUpdateMessageLog and OnMessageReceived, and the finalizer unregisters the client ID at the
 * server and releases the channel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Remoting.Channels.Http;

namespace MultiSite {
    public class RemotingClient : IRemotingObject {

        /// <summary>
        /// Set only after the server accepted RegisterClient. While it is false, every send
        /// rebuilds the whole remoting setup, and a socket error is reported as a failure to
        /// connect rather than as a dropped connection.
        /// </summary>
        private bool m_RemotingInitialized = false;

        /// <summary>
        /// Proxy from Activator.GetObject. Creating it does not contact the server, so connection
        /// errors first appear on RegisterClient or MessageToServer.
        /// </summary>
        private CommClientToServer m_oCommObject = null;
        /// <summary>
        /// Local MarshalByRefObject whose HandleToClient delegate the server stores and calls back
        /// over the channel; it is replaced on every re-initialisation.
        /// </summary>
        private CommServerToClient m_oCallBackObject = null;
        private TcpChannel m_oChannel = null;
        /// <summary>
        /// Local channel port from the config's port attribute. It stays 0 when the attribute is
        /// absent and is also part of the default client ID.
        /// </summary>
        private int m_iPort;
        private Configuration m_oConfig;

        public event UpdateMessageLogEventHandler OnUpdateMessageLog;
        public event MessageReceived OnMessageReceived;


        #region Properties
        public int Port {
            get { return m_iPort; }
        }

        public int ServerPort {
            get { return m_iServerPort; }
        }

        public string ServerIP {
            get { return m_sServerIP; }
        }

        public string ConnectionString {
            get { return m_sFENMEROConnectionString; }
        }

        public string AppPath {
            get { return m_sAppPath; }
        }

        public string ClientID {
            get { return m_sClientID; }
        }

        public Configuration Config {
            get { return m_oConfig; }
        }

        /// <summary>
        /// Config and Configuration return the same object; Config is the member IRemotingObject
        /// requires.
        /// </summary>
        public Configuration Configuration {
            get {
                return m_oConfig;
            }
        }
        #endregion

        private string m_sAppPath = "";
        /// <summary>
        /// Defaults used when RemotingClient.config omits a key: server localhost on port 50050. An
        /// empty client ID is replaced in LoadConfigs.
        /// </summary>
        private int m_iServerPort = 50050;
        private string m_sServerIP = "localhost";
        private string m_sClientID = "";
        private String m_sFENMEROConnectionString = "";

        #region Constructors
        public RemotingClient() {
            RemotingClientContructor(null);
        }
        public RemotingClient(string InstallPath) {
            RemotingClientContructor(InstallPath);
        }

        /// <summary>
        /// Order matters. LoadConfigs resolves m_sAppPath and the ports before Configuration is
        /// built from that path, and InitRemoting needs both the settings and m_oConfig for its
        /// error logging.
        /// </summary>
        private void RemotingClientContructor(string InstallPath) {
            m_sAppPath = InstallPath;
            LoadConfigs();

            m_oConfig = new Configuration(m_sAppPath);
            InitRemoting();
        }
        /// <summary>
        /// Runs on the finalizer thread. It makes a remote UnRegisterClient call, detaches the
        /// event handler and unregisters the channel, logging each failure instead of letting it
        /// escape.
        /// </summary>
        ~RemotingClient() {

            try {
                if (m_oCommObject != null) {
                    m_oCommObject.UnRegisterClient(m_sClientID);
                }

                if (m_oCallBackObject != null)
                    m_oCallBackObject.CommServerToClientEvent -= new RemotingCommEventHandler(m_oCallBackObject_CommServerToClientEvent);
            } catch (Exception exc) {
                m_oConfig.LogError(exc.Message + Environment.NewLine + exc.StackTrace);
            }
            if (m_oChannel != null) {
                try {
                    ChannelServices.UnregisterChannel(m_oChannel);
                } catch (Exception exc) {
                    m_oConfig.LogError(exc.Message + Environment.NewLine + exc.StackTrace);
                }
            }
        }

        #endregion

        /// <summary>
        /// Returns true only when the remote call returns without an exception. The callback
        /// delegate travels with every message, so the server re-registers this client each time.
        /// An exception raised while InitRemoting sets up the channel happens before the try, so it
        /// reaches the caller instead of becoming false.
        /// </summary>
        public bool SendMessageToServer(CommArgs.MessageTypeEnum msgtype, string Message, string RelayTargets) {
            bool result = false;
            InitRemoting();
            try {
                m_oCommObject.MessageToServer(msgtype, Message, m_sClientID, new RemotingCommEventHandler(this.m_oCallBackObject.HandleToClient), RelayTargets);
                result = true;
            } catch (System.Net.Sockets.SocketException exc) {
                // Before a successful registration, a socket error means the server was never
                // reached; after it, the link was lost. Clearing the flag makes the next send
                // rebuild the channel and proxy.
                if (!m_RemotingInitialized)
                    LogError("Error openning connection to the server.  Please verify that the server is running on port " + m_iServerPort.ToString(), exc);
                else
                    LogError("The connection to the server has been dropped.  Please verify that the server is running on port " + m_iServerPort.ToString(), exc);
                m_RemotingInitialized = false;
            } catch (Exception exc) {
                LogError(exc.Message, exc);

            }
            return result;
        }

        /// <summary>
        /// Byte-array twin of the string overload, with the same result and error handling.
        /// </summary>
        public bool SendMessageToServer(CommArgs.MessageTypeEnum msgtype, byte[] Message, string RelayTargets) {
            bool result = false;
            InitRemoting();
            try {
                m_oCommObject.MessageToServer(msgtype, Message, m_sClientID, new RemotingCommEventHandler(this.m_oCallBackObject.HandleToClient), RelayTargets);
                result = true;
            } catch (System.Net.Sockets.SocketException exc) {
                if (!m_RemotingInitialized)
                    LogError("Error openning connection to the server.  Please verify that the server is running on port " + m_iServerPort.ToString(), exc);
                else
                    LogError("The connection to the server has been dropped.  Please verify that the server is running on port " + m_iServerPort.ToString(), exc);

                m_RemotingInitialized = false;
            } catch (Exception exc) {
                LogError(exc.Message, exc);

            }
            return result;
        }

        public bool SendMessageToClients(string ClientID, CommArgs.MessageTypeEnum msgtype, string Message) {
            return SendMessageToServer(msgtype, Message, ClientID);
        }

        /// <summary>
        /// IDs are joined with ';', the separator the server splits RelayTargets on; for example A
        /// and B become "A;B". A single ID of "*" asks the server to relay to every registered
        /// client.
        /// </summary>
        public bool SendMessageToClients(List<string> ClientIDs, CommArgs.MessageTypeEnum msgtype, string Message) {
            return SendMessageToServer(msgtype, Message, string.Join(";", ClientIDs.ToArray()));
        }

        public bool SendMessageToClients(string ClientID, CommArgs.MessageTypeEnum msgtype, byte[] Message) {
            return SendMessageToServer(msgtype, Message, ClientID);
        }

        public bool SendMessageToClients(List<string> ClientIDs, CommArgs.MessageTypeEnum msgtype, byte[] Message) {
            return SendMessageToServer(msgtype, Message, string.Join(";", ClientIDs.ToArray()));
        }



        /// <summary>
        /// Writes straight to error.log in m_sAppPath, not to the Configuration log file. Any write
        /// failure is wrapped in a new exception, so a logging failure escapes from the catch
        /// blocks of SendMessageToServer.
        /// </summary>
        private void LogError(String Message, Exception TheEx) {
            try {

                using (StreamWriter oStreamWritter = new StreamWriter(new FileStream(m_sAppPath + "\\error.log", FileMode.Append))) {
                    oStreamWritter.WriteLine("[" + DateTime.Now.ToString() + "] " + Message + Environment.NewLine + TheEx.ToString() + Environment.NewLine);
                    oStreamWritter.Flush();
                    oStreamWritter.Close();
                }

            } catch (Exception exc) {
                throw new Exception("Error log could not be appended", exc);
            }
        }

        /// <summary>
        /// Takes the app directory from this assembly's location when none was given, then looks
        /// for RemotingClient.config there and in the parent directory. Only the first attribute of
        /// each child element is read, and its name is the key, so &lt;x serverport="50051"/&gt;
        /// sets the server port. Unknown keys are skipped, and a non-numeric port makes
        /// Convert.ToInt32 throw.
        /// </summary>
        private void LoadConfigs() {
            if (m_sAppPath == null || m_sAppPath.Length == 0) {
                m_sAppPath = typeof(RemotingClient).Assembly.Location;
                m_sAppPath = Path.GetDirectoryName(m_sAppPath);
            }

            string sConfigFile = m_sAppPath + @"\RemotingClient.config";
            if (!File.Exists(sConfigFile)) {
                sConfigFile = m_sAppPath + @"\..\RemotingClient.config";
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
                            case "server":
                                m_sServerIP = sValue; break;
                            case "serverport":
                                m_iServerPort = Convert.ToInt32(sValue); break;
                            // machinename and clientid are two names for the same setting.
                            case "machinename":
                            case "clientid":
                                m_sClientID = sValue; break;
                            case "wtsconnectionstring":
                                m_sFENMEROConnectionString = sValue; break;
                            default:
                                continue;
                        }
                    }
                }

            }

            // The default ID is the machine name, a colon and the local port, ending in ":0" when
            // no port is configured.
            if (m_sClientID == null || m_sClientID.Length == 0)
                m_sClientID = Environment.MachineName + ":" + m_iPort.ToString();
        }

        /// <summary>
        /// Does nothing once registration has succeeded. Otherwise it drops any earlier channel and
        /// registers a new one on m_iPort, unless a channel with the same name is already
        /// registered. It then builds the proxy and a fresh callback object and registers the
        /// client. Channel errors are logged and thrown again; registration errors are only logged,
        /// which leaves the flag false so the next call starts over.
        /// </summary>
        private void InitRemoting() {
            //Register the channel that is used to communicate with the server

            if (!m_RemotingInitialized) {


                try {
                    if (m_oChannel != null) {
                        // Unregisters only when the channel registered under that name is this
                        // very instance, so a channel registered by other code is left alone.
                        if (ChannelServices.GetChannel(m_oChannel.ChannelName) == m_oChannel)
                            ChannelServices.UnregisterChannel(m_oChannel);
                        m_oChannel.StopListening(null);
                    }
                    m_oChannel = new TcpChannel(m_iPort);
                    if (ChannelServices.GetChannel(m_oChannel.ChannelName) == null)
                        ChannelServices.RegisterChannel(m_oChannel, false);
                } catch (Exception exc) {
                    m_oConfig.LogError(exc.Message + Environment.NewLine + exc.StackTrace);
                    throw new Exception("Remoting could not register the TCP channel.", exc);
                }

                // The object URI must match the name the server passes to
                // RegisterWellKnownServiceType.
                string sRemoteObjectPath = "tcp://{0}:{1}/CommClientToServer";
                sRemoteObjectPath = String.Format(sRemoteObjectPath, m_sServerIP, m_iServerPort);

                m_oCommObject = (CommClientToServer)Activator.GetObject
                        (typeof(CommClientToServer),
                        sRemoteObjectPath);

                m_oCallBackObject = new CommServerToClient();

                m_oCallBackObject.CommServerToClientEvent += new RemotingCommEventHandler(m_oCallBackObject_CommServerToClientEvent);
                try {
                    m_oCommObject.RegisterClient(m_sClientID, new RemotingCommEventHandler(m_oCallBackObject.HandleToClient));
                    m_RemotingInitialized = true;
                } catch (System.Net.Sockets.SocketException exc) {
                    m_oConfig.LogError(exc.Message + Environment.NewLine + exc.StackTrace);
                } catch (Exception exc) {
                    m_oConfig.LogError(exc.Message + Environment.NewLine + exc.StackTrace);
                }

            }

        }

        /// <summary>
        /// Raises OnUpdateMessageLog with the text value, which is null for byte-array messages,
        /// then OnMessageReceived with the full arguments.
        /// </summary>
        private void m_oCallBackObject_CommServerToClientEvent(CommArgs e) {
            if (OnUpdateMessageLog != null)
                OnUpdateMessageLog(e.Value);
            if (OnMessageReceived != null)
                OnMessageReceived(e);
        }
    }
}
