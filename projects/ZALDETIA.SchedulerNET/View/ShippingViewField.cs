using System;

namespace ZALDETIA.View
{
    /// <summary>A column of the shipping schedule: the WorkOrder property it shows and its type,
    /// by which the shipping view sorts.</summary>
    public class ShippingViewField : ViewField
    {
        public string WorkOrderPropertyName { get; set; } = string.Empty;
    }
}
