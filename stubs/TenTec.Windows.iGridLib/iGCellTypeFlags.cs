// Stand-in for 10Tec iGrid's cell type flags (see iGrid.cs): NoTextEdit keeps a drop-down cell
// from taking typed text.
using System;

namespace TenTec.Windows.iGridLib
{
    [Flags]
    public enum iGCellTypeFlags
    {
        NotSet = 0,
        NoTextEdit = 1,
        ReadOnlyDropDownListControl = 2,
        // ZALDETIA.SchedulerNET.ShippingRevised's split of a work order into assemblies: a drop-down cell with no value until one is chosen.
        NoDefaultValue = 4,
        Unassigned = 8
    }
}
