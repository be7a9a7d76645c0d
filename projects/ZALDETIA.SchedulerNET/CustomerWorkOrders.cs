/*
 * Groups a customer's info with a work order list. The constructor creates both, so the getters
 * return non-null objects until a setter replaces them.
 */
using System.Data.SqlClient;

using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	public class CustomerWorkOrders
	{
        private WorkOrderList m_oWOL;
        private CustomerInfo m_oCustInfo;

        public CustomerWorkOrders()
        {
            m_oWOL = new WorkOrderList();
            m_oCustInfo = new CustomerInfo();
        }

        public WorkOrderList WorkOrders
        {
            get { return m_oWOL; }
            set { m_oWOL = value; }
        }

        public CustomerInfo CustInfo
        {
            get { return m_oCustInfo; }
            set { m_oCustInfo = value; }
        }
	}
}
