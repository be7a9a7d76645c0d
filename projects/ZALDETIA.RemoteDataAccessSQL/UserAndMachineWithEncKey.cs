using System;
using System.Collections.Generic;
namespace ZALDETIA.RemoteDataAccessSQL
{
    public class UserAndMachineWithEncKey
    {
        public bool UserID { get; set; }
        public string EncryptionKey { get; set; }

    }
}
