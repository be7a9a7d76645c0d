using TormeVex.Invoicing;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The invoice whose shipping and handling charge the scheduler's invoicing asks for.</summary>
    public class CalculateShippingChargeForInvoice : BaseProgrammingPointParams
    {
        public CalculateShippingChargeForInvoice(clsApplicationObject appObject) : base(appObject)
        {
        }

        public Invoice Invoice { get; set; }
    }
}
