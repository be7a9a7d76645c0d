using System.IO;
using System.IO.Pipes;
using System.Text;

namespace TormeVex.Credentials
{
    /// <summary>
    /// Reads the credentials a starting program hands to the program it starts, over the named pipe
    /// called by the server ID given on the command line: the user name, then the password, each a
    /// length-prefixed UTF-8 string.
    /// </summary>
    public class NamedPipesCredentialsExchangeClient
    {
        /// <summary>Connects to the server's pipe within the timeout (milliseconds) and reads one UserInfo; throws TimeoutException when no server answers.</summary>
        public UserInfo ReadData(string ServerID, int Timeout)
        {
            using (NamedPipeClientStream oPipe = new NamedPipeClientStream(".", ServerID.ToLower(), PipeDirection.In))
            {
                oPipe.Connect(Timeout);
                using (BinaryReader oReader = new BinaryReader(oPipe, Encoding.UTF8))
                {
                    UserInfo oUserInfo = new UserInfo();
                    oUserInfo.UserName = oReader.ReadString();
                    oUserInfo.Password = oReader.ReadString();
                    return oUserInfo;
                }
            }
        }
    }
}
