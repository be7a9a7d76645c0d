/*
 * Shared contract of the remoting link. IRemotingObject is implemented by both client and server,
 * and CommArgs is the serializable message copied across the channel. CommServerToClient lives in
 * each client and receives server callbacks, while CommClientToServer is the object the server
 * publishes. Clients call MessageToServer or RegisterClient on it, and it keeps
 * client-ID-to-callback delegates in a static dictionary and raises static events the server
 * subscribes to. The server later sends by invoking those delegates, which call HandleToClient in
 * the client.
 */
using System;
using System.Collections.Generic;

namespace MultiSite {
    /// <summary>
    /// Common surface of client and server, so callers can send to client IDs without knowing which
    /// side they hold.
    /// </summary>
    public interface IRemotingObject {
        event MessageReceived OnMessageReceived;
        String ConnectionString {
            get;
        }
        String AppPath {
            get;
        }
        int Port {
            get;
        }
        Configuration Config {
            get;
        }


        bool SendMessageToClients(String ClientID, CommArgs.MessageTypeEnum msgtype, String Message);
        bool SendMessageToClients(List<String> ClientIDs, CommArgs.MessageTypeEnum msgtype, String Message);

        bool SendMessageToClients(String ClientID, CommArgs.MessageTypeEnum msgtype, byte[] Message);
        bool SendMessageToClients(List<String> ClientIDs, CommArgs.MessageTypeEnum msgtype, byte[] Message);
    }
    #region Delecates

    public delegate void UpdateMessageLogEventHandler(string Message);
    /// <summary>
    /// Signature of the client callback the server stores; it crosses the channel as a delegate to
    /// HandleToClient.
    /// </summary>
    public delegate void RemotingCommEventHandler(CommArgs e);
    public delegate void RemotingClientRegistered(String ClientID);
    public delegate void MessageReceived(CommArgs e);
    #endregion

    /// <summary>
    /// Serializable, so it is copied to the other side. The string constructor leaves ByteArray
    /// null and the byte constructor leaves Value null, which receivers use to tell the two apart.
    /// Neither constructor sets RequestConfirmation.
    /// </summary>
    [Serializable]
    public class CommArgs {
        public enum MessageTypeEnum { Ping, PlainText, SerializedSqlRecords, Event, EventData };

        private string m_sValue;
        private string m_sSenderID;
        private MessageTypeEnum m_oMessageType;
        private byte[] m_bArray;
        private bool m_RequestConfirmation;
        private String m_sRelayToTargets;

        #region Properties
        public string SenderID {
            get { return m_sSenderID; }
            set { m_sSenderID = value; }
        }

        public string Value {
            get { return m_sValue; }
            set { m_sValue = value; }
        }

        public byte[] ByteArray {
            get { return m_bArray; }
            set { m_bArray = value; }
        }
        public MessageTypeEnum MessageType {
            get { return m_oMessageType; }
            set { m_oMessageType = value; }
        }

        public bool RequestConfirmation {
            get { return m_RequestConfirmation; }
            set { m_RequestConfirmation = value; }
        }

        /// <summary>
        /// Semicolon-separated client IDs, "*" for all clients, or empty for no relay.
        /// </summary>
        public string RelayTargets {
            get { return m_sRelayToTargets; }
            set { m_sRelayToTargets = value; }
        }
        #endregion 

        public CommArgs(MessageTypeEnum type, String Value, string sSenderID, String RelayTargets) {
            m_sValue = Value;
            m_sSenderID = sSenderID;
            m_oMessageType = type;
            m_sRelayToTargets = RelayTargets;

        }

        public CommArgs(MessageTypeEnum type, byte[] Value, string sSenderID, String RelayTargets) {
            m_bArray = Value;
            m_sSenderID = sSenderID;
            m_oMessageType = type;
            m_sRelayToTargets = RelayTargets;

        }
    }

    /// <summary>
    /// Derives from MarshalByRefObject, so the server holds a reference back into the client
    /// process instead of a copy.
    /// </summary>
    public class CommServerToClient : MarshalByRefObject {
        public event RemotingCommEventHandler CommServerToClientEvent;
        public CommServerToClient() {
        }
        /// <summary>
        /// Local path that wraps plain text as a PlainText message with sender "server" and no
        /// relay targets.
        /// </summary>
        public void MessageToClient(string Message) {
            if (CommServerToClientEvent != null)
                CommServerToClientEvent(new CommArgs(CommArgs.MessageTypeEnum.PlainText, Message, "server", ""));
        }


        /// <summary>
        /// OneWay: the server's call does not wait for the client's handlers to finish, and no
        /// result or exception goes back to it.
        /// </summary>
        [System.Runtime.Remoting.Messaging.OneWay]
        public void HandleToClient(CommArgs e) {
            if (CommServerToClientEvent != null) {
                CommServerToClientEvent(e);
            }

        }
    }

    //THis object in created by the server and acts as singleton
    //That means only one object is created when accessed.
    //This way, all clients call the same method instance of this class
    //when talking to the server.
    public class CommClientToServer : MarshalByRefObject {
        #region Variables
        //Stores clients registered with the server.
        //key is the clientID, value is the client callback method
        private static Dictionary<string, RemotingCommEventHandler> m_dicCallbacks;
        /// <summary>
        /// Guards the static dictionary, which every instance shares.
        /// </summary>
        private static readonly object m_oCallbacksLock = new object();
        #endregion

        #region Events/Delegates
        /// <summary>
        /// Static, so handlers the server attaches see calls made on any instance, including the
        /// one remoting creates.
        /// </summary>
        public static event RemotingCommEventHandler CommClientToServerEvent;
        public static event RemotingClientRegistered OnClientRegistered;
        public static event RemotingClientRegistered OnClientUnRegistered;
        #endregion

        #region Constructors/Destructors
        /// <summary>
        /// Creates the shared dictionary once under the lock; later instances reuse it.
        /// </summary>
        public CommClientToServer() {
            //Set the callback dictionary for the singleton
            lock (m_oCallbacksLock) {
                if (m_dicCallbacks == null)
                    m_dicCallbacks = new Dictionary<string, RemotingCommEventHandler>();
            }
        }
        #endregion

        /// <summary>
        /// This function handles all communcation from clients to the server.
        /// </summary>
        /// <param name="RelayTargets">Clients that this message will be relayed to.  *=all clients</param>
        public void MessageToServer(CommArgs.MessageTypeEnum msgtype, String Message, String ClientID, RemotingCommEventHandler Callback, String RelayTargets) {
            // Registering on each message refreshes the stored callback, so a client that created
            // a new callback object is reached at the new one.
            if (ClientID != null && Callback != null)
                RegisterClient(ClientID, Callback);

            if(CommClientToServerEvent != null)
                CommClientToServerEvent(new CommArgs(msgtype, Message, ClientID, RelayTargets));
        }

        public void MessageToServer(CommArgs.MessageTypeEnum msgtype, byte[] Message, String ClientID, RemotingCommEventHandler Callback, String RelayTargets) {
            if (ClientID != null && Callback != null)
                RegisterClient(ClientID, Callback);

            if (CommClientToServerEvent != null)
                CommClientToServerEvent(new CommArgs(msgtype, Message, ClientID, RelayTargets));
        }

        /// <summary>
        /// This is the first time a "client" communicates with the server, hence the
        /// first time she also sends a "Callback" methode to the server
        /// </summary>
        public bool RegisterClient(String ClientID, RemotingCommEventHandler Callback) {
            //Register client - callback
            lock (m_oCallbacksLock) {
            // A known ID only has its callback replaced and raises no OnClientRegistered; a new ID
            // raises it. Both paths return true. Handlers run while the lock is held, so other
            // threads calling these methods wait until the handlers return.
            if (m_dicCallbacks.ContainsKey(ClientID)) {
                m_dicCallbacks[ClientID] = Callback;
                return true;
            } else {
                m_dicCallbacks.Add(ClientID, Callback);
                if (OnClientRegistered != null) {
                    OnClientRegistered(ClientID);
                }
                return true;
            }
            }
        }

        /// <summary>
        /// Returns false for an unknown ID. OnClientUnRegistered is raised only when an entry was
        /// removed.
        /// </summary>
        public bool UnRegisterClient(String ClientID) {
            lock (m_oCallbacksLock) {
            if (!m_dicCallbacks.ContainsKey(ClientID))
                return false;
            m_dicCallbacks.Remove(ClientID);
            if (OnClientUnRegistered != null) {
                OnClientUnRegistered(ClientID);
            }
            return true;
            }
        }

        /// <summary>
        /// Returns null for an unknown ID; the server logs that case instead of sending.
        /// </summary>
        public RemotingCommEventHandler GetClientCallback(String ClientID) {
            lock (m_oCallbacksLock) {
            if (m_dicCallbacks.ContainsKey(ClientID)) {
                return m_dicCallbacks[ClientID];
            } else {
                return null;
            }
            }
        }
        public Dictionary<string, RemotingCommEventHandler> ClientCallbacks {
            get {
                //A copy, so a client registering meanwhile does not break a caller's loop
                lock (m_oCallbacksLock) {
                    return new Dictionary<string, RemotingCommEventHandler>(m_dicCallbacks);
                }
            }
        }
    }


}
