/*
 * A ViewFieldCustomizer subclass adds a "Dealer Region" work order field. The test writes an
 * encrypted scheduler config that names this class by assembly and class name, loads that config
 * into ScreenData, and checks that the view setup screen offers the field under its WorkOrder
 * node.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Security;
using Xunit;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>A customer's view fields, the class the scheduler configuration names.</summary>
    public class CustomerViewFields : ViewFieldCustomizer
    {
        public override List<ViewField> GetAdditionalViewFields(ViewTypes viewType)
        {
            return new List<ViewField> { new ViewField { Name = "Dealer Region", DBTable = ViewFieldDBTable.WorkOrders, FieldType = ViewFieldType.WorkOrder } };
        }
    }

    public partial class ScreenTests
    {
        [Fact]
        public void TheViewSetupOffersTheFieldsOfTheCustomizerTheConfigurationNames()
        {
            // The class name is written in lower case, and the test expects the field to appear
            // anyway.
            new Encryption().Encrypt("<scheduler><config ViewFieldCustomizerAssembly=\"Scheduler.Tests\" ViewFieldCustomizerClass=\"zaldetia.schedulernet.tests.customerviewfields\" /></scheduler>",
                Path.Combine(m_sFolder, "scheduler.config.enc"));
            m_oData.Initialize("", "", "", Guid.Empty, new SchedulerConfiguration(m_sFolder, ""), new clsUser { UserName = "planner" }, "");

            using (FormSetupView setup = OpenSetupView())
            {
                TreeNode workOrderFields = Find<TreeView>(setup, "tvAvailable").Nodes[ViewFieldType.WorkOrder.ToString()];
                Assert.Contains("Dealer Region", workOrderFields.Nodes.Cast<TreeNode>().Select(n => n.Text));
            }
        }
    }
}
