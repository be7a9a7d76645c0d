using System.Xml;
using ZALDETIA.SchedulerNET;

namespace ReportingShared
{
    public partial class ReportingHelper
    {
        /// <summary>As the overload without data access, which ZALDETIA.SchedulerNET.ShippingRevised's packing slip hands too.</summary>
        public static void GenerateShipmentInfo(XmlTextWriter myXmlTextWriter, Shipment shipment, BaseDataAccess oDA)
        {
            GenerateShipmentInfo(myXmlTextWriter, shipment);
        }
    }
}
