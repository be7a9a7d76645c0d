/*
 * Fetches unit configurations from a .NET Remoting server over TCP instead of reading storage
 * directly. The constructor obtains a proxy for IRemotedUnitConfigurationDataAccess, and each load
 * first copies a static token and encryption key into the remoting CallContext, then calls the
 * remote GetUnitConfiguration and passes the returned bytes through UnitConfigurationHelper. The
 * token and key are static, set through SetStaticProps, and shared by every instance under one
 * lock. Until SetStaticProps runs, the context carries the fields' default values.
 */
using System;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.Quotation;

namespace FENMERO.UnitConfigurationDataAccess
{
    public class RemotedUnitConfigurationDataAccess : IUnitConfigurationDataAccess
    {
        private readonly RemotedUnitConfigurationDataAccessConfiguration _configuration;
        private readonly IRemotedUnitConfigurationDataAccess m_oDataAccess;
        /// <summary>
        /// Static, so one SetStaticProps call applies to every instance; m_oContextLocker keeps the
        /// token and key paired between the writer and SetContext.
        /// </summary>
        private static long m_iToken;
        private static byte[] m_btEncryptionKey;
        private static object m_oContextLocker = new object();

        public RemotedUnitConfigurationDataAccess(FENMERORemotingConfiguration config, RemotedUnitConfigurationDataAccessConfiguration configuration)
        {
            // Activator.GetObject only builds a proxy, so an unreachable server surfaces on the
            // first remote call, not here.
            this.m_oDataAccess = this.CreateRemoteComponent(config.IPAddress, config.PortNumber, config.ServerName);
            this._configuration = configuration;
        }

        public string DatabaseLocation => this._configuration.ConnectionString;

        public bool EnablePOFunctionality => this._configuration.EnablePOFunctionality;

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig)
        {
            return (byte[])this.ObtainUnitConfiguration(LineItemMaster, true, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, false);
        }

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            return (byte[])this.ObtainUnitConfiguration(LineItemMaster, true, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, LoadForCanceledLines);
        }

        public string UnitConfiguration(clsLineItemMaster LineItemMaster)
        {
            bool NeedFixUnitConfig;
            return (string)this.ObtainUnitConfiguration(LineItemMaster, false, true, out NeedFixUnitConfig, false);
        }

        /// <summary>
        /// Always runs the helper with a null line item ID list and allows fixing only when the
        /// server's flag reports hash-code origin.
        /// </summary>
        private object ObtainUnitConfiguration(clsLineItemMaster LineItemMaster, bool AsZipped, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            string UnitConfiguration = string.Empty;
            byte[] UnitConfigurationNative = (byte[])null;
            NeedFixUnitConfig = false;
            // With no proxy, returns an empty string or null bytes and NeedFixUnitConfig stays
            // false.
            if (this.m_oDataAccess != null)
            {
                // The context is set right before the call so the current token and key travel
                // with it.
                this.SetContext();
                bool FromHashCode;
                UnitConfigurationHelper.LoadUnitConfigurationFromBinaryData(this.m_oDataAccess.GetUnitConfiguration(LineItemMaster.LineItemMasterID, out FromHashCode), LineItemMaster, (LineItemIDList)null, AsZipped ? DesiredUnitConfigurationFormat.Native : DesiredUnitConfigurationFormat.XML, FromHashCode & FixUnitConfigIfAppropriate, out UnitConfiguration, out UnitConfigurationNative, this._configuration.EnablePOFunctionality, LoadForCanceledLines);
                // Precedence groups this as (!fix & fromHash) && nonEmpty, so it is true only for
                // hash-backed data loaded with fixing off that still yields output.
                NeedFixUnitConfig = !FixUnitConfigIfAppropriate & FromHashCode && ((UnitConfigurationNative != null && UnitConfigurationNative.Length != 0) || !string.IsNullOrEmpty(UnitConfiguration));
            }
            // There is no zip or unzip fallback here; the requested form is whatever the helper
            // produced.
            if (!AsZipped)
                return (object)UnitConfiguration;
            return (object)UnitConfigurationNative;
        }

        /// <summary>
        /// Replaces the token and key used by every later load in the process.
        /// </summary>
        public static void SetStaticProps(long token, byte[] encryptionKey)
        {
            lock (RemotedUnitConfigurationDataAccess.m_oContextLocker)
            {
                RemotedUnitConfigurationDataAccess.m_iToken = token;
                RemotedUnitConfigurationDataAccess.m_btEncryptionKey = encryptionKey;
            }
        }

        private void SetContext()
        {
            lock (RemotedUnitConfigurationDataAccess.m_oContextLocker)
            {
                System.Runtime.Remoting.Messaging.CallContext.SetData("Token", (object)RemotedUnitConfigurationDataAccess.m_iToken);
                System.Runtime.Remoting.Messaging.CallContext.SetData("EncryptionKey", (object)RemotedUnitConfigurationDataAccess.m_btEncryptionKey);
            }
        }

        private IRemotedUnitConfigurationDataAccess CreateRemoteComponent(string IPAddress, int TCPPort, string ServerName)
        {
            return (IRemotedUnitConfigurationDataAccess)Activator.GetObject(typeof(IRemotedUnitConfigurationDataAccess), "tcp://" + IPAddress + ":" + TCPPort.ToString() + "/" + ServerName);
        }
    }
}
