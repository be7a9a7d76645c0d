using System;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>The user and machine a remoting session token stands for, and the session's encryption key (null when it has none).</summary>
    public class UserAndMachineWithEncKey
    {
        public UserAndMachineWithEncKey(Guid userID, Guid machineID, byte[] encryptionKey)
        {
            UserID = userID;
            MachineID = machineID;
            EncryptionKey = encryptionKey;
        }

        public Guid UserID { get; }
        public Guid MachineID { get; }
        public byte[] EncryptionKey { get; }
    }
}
