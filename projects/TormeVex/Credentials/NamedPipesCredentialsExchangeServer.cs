using System.IO;
using System.IO.Pipes;
using System.Text;

namespace TormeVex.Credentials
{
    /// <summary>
    /// Hands credentials to a program it starts: that program is given the argument
    /// CommandLineParamName + server ID, and reads the user name and password from the named pipe
    /// of that ID (NamedPipesCredentialsExchangeClient), each a length-prefixed UTF-8 string.
    /// The pipe's name is the ID lower-cased on both sides: Windows matches pipe names whatever
    /// their case, and a reader may lower the ID (AlternateMPLoginProcessData); Mono's does not.
    /// </summary>
    public class NamedPipesCredentialsExchangeServer
    {
        /// <summary>The command line argument's prefix (lower case) before the server ID.</summary>
        public const string CommandLineParamName = "credentialsserver:";

        /// <summary>Waits (up to the timeout, milliseconds) for the client of the pipe ServerID and writes the credentials to it.</summary>
        public void WriteData(string ServerID, UserInfo Credentials, int Timeout)
        {
            using (NamedPipeServerStream oPipe = new NamedPipeServerStream(ServerID.ToLower(), PipeDirection.Out, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous))
            {
                System.IAsyncResult oWait = oPipe.BeginWaitForConnection(null, null);
                if (!oWait.AsyncWaitHandle.WaitOne(Timeout))
                    throw new System.TimeoutException("No program read the credentials of " + ServerID + ".");
                // The pipe counts as connected (and can be written) only once the wait is ended.
                oPipe.EndWaitForConnection(oWait);
                using (BinaryWriter oWriter = new BinaryWriter(oPipe, Encoding.UTF8))
                {
                    oWriter.Write(Credentials.UserName ?? string.Empty);
                    oWriter.Write(Credentials.Password ?? string.Empty);
                }
            }
        }
    }
}
