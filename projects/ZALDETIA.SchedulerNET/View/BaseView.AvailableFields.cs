using System.Collections.Generic;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.View
{
    public partial class BaseView
    {
        /// <summary>The fields every view can show: the shipping grid's fields (quotes, clients, line items, work orders, items, back orders, the configured notes).</summary>
        public static List<ViewField> GetAvailableFields(SchedulerConfiguration SchedulerConfig, clsApplicationConfiguration AppConfig)
        {
            return ShippingView.GetAvailableFields(SchedulerConfig, AppConfig);
        }
    }
}
