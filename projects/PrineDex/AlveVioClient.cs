using System;
using System.Collections.Generic;

namespace PrineDex
{
    /// <summary>
    /// A simple class for exposing the client's used in AlveVio to other projects
    /// </summary>
    public class AlveVioClient
    {
        public Guid ClientID { get; set; }
        public string ClientName { get; set; }
        public string ClientNumber { get; set; }
        public string DeliveryPlant { get; set; }
        /// <summary>
        /// Status is a plain integer; its meaning comes from whatever fills this object.
        /// </summary>
        public int Status { get; set; }
    }

    /// <summary>
    /// Collection of type AlveVioClient
    /// </summary>
    public class AlveVioClientList : List<AlveVioClient>
    {
    }
}
