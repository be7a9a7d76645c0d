/*
 * Pairs a user ID with a machine ID; both default to Guid.Empty.
 */
using System;

namespace TormeVex.Quotation
{
    public class PersonalInfoTag
    {
        public Guid gUserID { get; set; }
        public Guid gMachineID { get; set; }
    }
}
