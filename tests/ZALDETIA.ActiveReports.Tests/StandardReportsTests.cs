using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ActiveReports.Tests
{
    /// <summary>The built-in reports, as the scheduler's machine integrations show them.</summary>
    public class StandardReportsTests
    {
        /// <summary>The saw's batch: three parts of one profile, cut from bars of 100.</summary>
        private class SawBatch : BaseDataAccess
        {
            private readonly Dictionary<int, string> m_oLengths = new Dictionary<int, string> { { 1, "60" }, { 2, "40" }, { 3, "30" } };

            public override string GetBatchName(int BatchID) { return "Batch " + BatchID; }

            public override List<Part> GetAllPartsForMachineAndBatch(int BatchID, int MachineID)
            {
                return m_oLengths.Keys.Select(id => new Part { PartID = id, Code = "P1", WorkOrderNumber = "WO" + id }).ToList();
            }

            public override List<PartOptimization> GetAllPartOptimization()
            {
                return new List<PartOptimization> { new PartOptimization { PartNumber = "P1", FixtureGroup = "F1", Length = 100 } };
            }

            public override List<Instruction> GetAllPartInstructions(int PartID)
            {
                return new List<Instruction> { new Instruction { Name = "CutLength", Value = m_oLengths[PartID] } };
            }
        }

        [Fact]
        public void TheOptimizedSawShowsItsCutListByBarUnderTheBatchName()
        {
            var config = new System.Xml.XmlDocument();
            config.LoadXml("<SturtzSawOptimized><config DisplayReport=\"true\" /></SturtzSawOptimized>");
            string file = System.IO.Path.GetTempFileName();
            // The scheduler's settings, beside the program, as the scheduler ships them.
            string settings = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "scheduler.config.enc");
            new TormeVex.Security.Encryption().Encrypt("<scheduler><config /></scheduler>", settings);
            // The saw writes the report's data to C:\, which Mono takes for a folder "C:" in the current one.
            string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "saw-" + System.Guid.NewGuid().ToString("N"));
            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(folder, "C:"));
            string start = System.Environment.CurrentDirectory;
            System.Environment.CurrentDirectory = folder;
            var saw = new SturtzSawOptimized { DataAccess = new SawBatch(), ConfigXML = config.DocumentElement, OutputFilePath1 = file };
            try
            {
                Assert.True(saw.CreateOutputFile(new CreateOutputFileParameters { BatchID = 7, MachineID = 2, ViewData = new List<string>() }));

                using (Form viewer = Application.OpenForms.Cast<Form>().Single(f => f.Name == "frmReportViewer"))
                {
                    string[] lines = viewer.Controls.Find("pages", true).Single().Text.Split(new[] { "\r\n", "\n" }, System.StringSplitOptions.None);
                    Assert.Equal("Optimized cut list  Batch 7", lines[0]);
                    // Bar 1 holds the 60 and the 30, bar 2 the 40: bar, profile, bar length, order, cut length, bin, colour.
                    Assert.Equal(new[] { "1  P1  100  WO1  60  0  ", "1  P1  100  WO3  30  0  ", "2  P1  100  WO2  40  0  " }, lines.Skip(1).Take(3));
                }
            }
            finally
            {
                System.IO.File.Delete(file);
                System.IO.File.Delete(settings);
                System.Environment.CurrentDirectory = start;
                System.IO.Directory.Delete(folder, true);
            }
        }
    }
}
