/*
 * Supplies ScreenData with fixed rework codes, one employee, one back-order reason and a settable
 * list of rework parts, then tests the rework scan form. One test checks the lists filled on
 * opening, the refusal of a malformed scan, and the parts grid that LoadAssemblySequenceParts
 * fills. The other checks that clicking the assembly sequence grid hands focus back to the scan
 * box.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.SchedulerNET.BarCoding;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The rework scan's calls.</summary>
    public partial class ScreenData
    {
        public List<ReworkPartInfo> ReworkParts = new List<ReworkPartInfo>();

        public override List<ReworkCode> GetAllReworkCodes()
        {
            return new List<ReworkCode> { new ReworkCode { ID = 4, Name = "Glass broken" }, new ReworkCode { ID = 6, Name = "Wrong color" } };
        }

        public override List<Employee> GetAllEmployees()
        {
            return new List<Employee> { new Employee { EmployeeID = 9, FirstName = "Ann", LastName = "Lee" } };
        }

        public override DataSet LoadAllBackOrderReasons()
        {
            DataSet reasons = new DataSet();
            reasons.Tables.Add(Table("BackOrderReasonID", "Reason"));
            reasons.Tables[0].TableName = "BackOrderReasons";
            reasons.Tables[0].Rows.Add("1", "Parts late");
            return reasons;
        }

        public override List<ReworkPartInfo> GetReworkPartInfo(int AssemblySequenceID)
        {
            // Returns the same list for any sequence ID.
            return ReworkParts;
        }
    }

    /// <summary>Bar Coding's rework scan (FormReworkOrder).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheReworkScanListsTheScannedPartsSequenceWithThatPartNotReusedAndRefusesAMalformedWorkOrder()
        {
            m_oData.ReworkParts.Add(new ReworkPartInfo { PartSequenceID = 71, SequenceNumber = 5004, Code = "FR-1", Description = "Frame" });
            m_oData.ReworkParts.Add(new ReworkPartInfo { PartSequenceID = 72, SequenceNumber = 5005, Code = "GL-2", Description = "Glass", PurchaseDescription = "Tempered glass", SpecialOrder = true });

            using (FormReworkOrder rework = (FormReworkOrder)m_oWindow.OpenScreen("Bar Coding/Rework"))
            {
                // The first code, Glass broken, shows as chosen on opening, and the location list
                // begins with a Not selected entry.
                Assert.Equal("Glass broken", Find<ComboBox>(rework, "cboCodes").Text);
                Assert.Equal(new[] { "--Not selected--", "Main" }, Find<ComboBox>(rework, "cboLocations").Items.Cast<string>());
                Scan(rework, "12%");
                Assert.Equal("Invalid input: 12%", Find<Label>(rework, "lblScanStatus").Text);

                Find<RadioButton>(rework, "optPart").Checked = true;
                // Loads sequence 7 with 5005 as the scanned sequence number; GL-2 carries 5005, so
                // it is the part not reused and the row selected.
                rework.LoadAssemblySequenceParts(7, 5005);
                DataGridView parts = Find<DataGridView>(rework, "dgvAssemblySequenceParts");
                Assert.Equal(new object[] { true, false }, parts.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["ReusePart"].Value));
                // GL-2's row shows its purchase description, Tempered glass, rather than Glass.
                Assert.Equal("Tempered glass", parts.Rows[1].Cells["PartDescription"].Value);
                Assert.True(parts.Rows[1].Selected);
            }
        }

        [Fact]
        public void AClickOnTheAssemblySequencesGivesTheScannerItsInputBack()
        {
            using (FormReworkOrder rework = (FormReworkOrder)m_oWindow.OpenScreen("Bar Coding/Rework"))
            {
                // The sequence grid sits inside the first child of ctlWOAssemblySeq; Single throws
                // unless exactly one grid is there.
                DataGridView sequences = Find<Control>(rework, "ctlWOAssemblySeq").Controls[0].Controls.OfType<DataGridView>().Single();
                // Focus goes to the grid first, so the click must move it away.
                sequences.Focus();
                Assert.True(sequences.Focused);
                // OnClick is protected, so it is raised by reflection in place of a mouse click.
                typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(sequences, new object[] { System.EventArgs.Empty });
                Assert.True(Find<TextBox>(rework, "txtInput").Focused);
            }
        }
    }
}
