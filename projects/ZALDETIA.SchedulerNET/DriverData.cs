/*
 * Holds a driver's email, phone and cell phone number. The constructor sets each one to an empty
 * string, so none of them starts out null.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
    public class DriverData
    {
        public DriverData()
        {
            Email = String.Empty;
            Phone = String.Empty;
            CellPhoneNumber = String.Empty;
        }

        public string Email { get; set; }

        public string Phone { get; set; }

        public string CellPhoneNumber { get; set; }
    }
}
