using System;
using WeltaRia.WebCommon.Encryption;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// A signed-in session: its id, the session key the server gave, the exchanged keys and the
    /// offset of the server's clock from this one.
    /// </summary>
    public class SessionCookie
    {
        public string SessionID { get; set; }

        public byte[] EncryptionKey { get; set; }

        public AsymmetricServerAndClientKeys Keys { get; private set; }

        public TimeSpan ServerTimeOffset { get; private set; }

        public void SetKeys(AsymmetricServerAndClientKeys keys, TimeSpan serverTimeOffset)
        {
            Keys = keys;
            ServerTimeOffset = serverTimeOffset;
        }
    }
}
