/*
 * One contact person of a client or ship address, with phone, fax and email details and whether
 * order acknowledgements go to this contact's fax.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class ClientContact
    {
        public int ClientContactID { get; set; }

        public string Name { get; set; }
        public string Role { get; set; }
        public string Fax { get; set; }
        public string Phone { get; set; }
        public string MobilePhone { get; set; }
        public string Email { get; set; }
        /// <summary>
        /// False on a new instance, so a contact gets no acknowledgement fax unless this is set.
        /// </summary>
        public bool SendOrderAckToThisFax { get; set; }

    }
}
