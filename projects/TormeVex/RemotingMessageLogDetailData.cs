namespace TormeVex
{
    /// <summary>The stored detail of a remoting message log entry (its binary form, as kept).</summary>
    public class RemotingMessageLogDetailData
    {
        public byte[] Data { get; private set; }

        public void LoadBinarySerialization(byte[] data)
        {
            Data = data;
        }
    }
}
