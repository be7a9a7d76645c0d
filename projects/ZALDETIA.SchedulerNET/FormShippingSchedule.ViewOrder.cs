using System;
using System.Text;
using System.Windows.Forms;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The shipping schedule's "View Order" item, which the given code lacks: the view's values of each selected order.</summary>
    public partial class FormShippingSchedule
    {
        private void menuItemViewOrder_Click(object sender, EventArgs e)
        {
            StringBuilder text = new StringBuilder();
            foreach (IViewTag tag in shippingScheduleControl1.SelectedOrders)
                foreach (ViewItem item in m_oIView.ViewItems)
                    if (item.Tag == tag)
                    {
                        for (int i = 0; i < m_oIView.Fields.Count && i < item.Fields.Count; i++)
                            text.AppendLine(m_oIView.Fields[i].Name + ": " + item.Fields[i].Value);
                        text.AppendLine();
                    }
            MessageBox.Show(this, text.ToString(), "View Order");
        }
    }
}
