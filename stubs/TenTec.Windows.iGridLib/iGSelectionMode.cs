// Stand-in for 10Tec iGrid's selection mode (see iGrid.cs): One allows a single cell or row.
namespace TenTec.Windows.iGridLib
{
    public enum iGSelectionMode
    {
        One,
        MultiSimple,
        MultiExtended,
        // ZALDETIA.SchedulerNET.ShippingRevised's split of a work order into assemblies selects rows in ranges.
        MultiRange = MultiExtended
    }
}
