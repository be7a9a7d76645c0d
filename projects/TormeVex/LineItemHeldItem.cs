/*
 * A held item chosen on a line item, with its type, delivery method, status and retention flag. It
 * is tied to an appointment by an int ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemHeldItem
    {
        public int LineItemHeldItemID { get; set; }
        public int HeldItemTypeID { get; set; }
        public string Name { get; set; }
        public bool Selected { get; set; }
        public HeldItemDeliveryMethods DeliveryMethod { get; set; }
        public bool TiedToRetention { get; set; }
        public HeldItemStatuses Status { get; set; }
        public int AppointmentID { get; set; }


    }
}
