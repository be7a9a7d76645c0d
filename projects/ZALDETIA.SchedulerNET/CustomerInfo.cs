/*
 * Groups a customer's shipping details as public fields of a value type with no behaviour. Copying
 * the struct copies every field, so edits to a copy never reach the original. All fields are
 * strings except ShippingNumber, an int that defaults to 0.
 */
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    public struct CustomerInfo
    {
        public string ShippingIntegrationID;
        public string ShippingName;
        public int ShippingNumber;
        public string ShippingAddress1;
        public string ShippingAddress2;
        public string ShippingAddress3;
        public string ShippingCity;
        public string ShippingState;
        public string ShippingZip;
        public string ShippingPhone;
        public string ShippingFax;
        public string ShippingBranch;
        public string ShippingZone;
        public string ShippingZone2;
        public string ShippingMethod;
        public string ShippingMethod2;
        public string ShippingClientIntegrationID;
    }
}
