using System;
using System.Collections.Generic;
namespace TormeVex.Scheduling
{
    public class ShippingMethod
    {
        public ShippingInfoTypes TrackingNumberType { get; set; }
        public ShippingInfoTypes TruckingMethodType { get; set; }


        public bool AlwaysVisible { get; set; }
        public string Name { get; set; }
        public string Notes { get; set; }
        public string AccountingNote { get; set; }
        public string FreightCode { get; set; }
        public Guid ShippingMethodID { get; set; }
        public bool UseCalender { get; set; }
        public bool VisibleToConsumer { get; set; }
        public bool NeedTrailer { get; set; }
        public FOB DefaultFOB { get; set; }
        public FOB ShippingAddressDefaultFOB { get; set; }

        /// <summary>ZALDETIA.SchedulerNET's work order manager reads the chosen method as its name.</summary>
        public static implicit operator string(ShippingMethod Method)
        {
            return Method == null ? null : Method.Name;
        }

    
        /// <summary>The combo boxes of ZALDETIA.SchedulerNET.ShippingRevised's shipment and weekly shipment editors list the methods, and read the chosen one's text, by name.</summary>
        public override string ToString()
        {
            return Name;
        }
}
}
