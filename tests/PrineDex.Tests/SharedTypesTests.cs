/*
 * Tests for small shared types: a delivery zone's day letters, first day and date-range text, and
 * the value-and-flag format of extra field 4. They also check a line bill of materials' total cost
 * and the workflow task preferences file round trip.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace PrineDex.Tests
{
    public class SharedTypesTests
    {
        [Fact]
        public void DeliveryZone_NamesItsDays_AndTheFirstOne()
        {
            var zone = new ClientDeliveryZone { Tuesday = true, Thursday = true };
            // Each delivery day gives one letter, T for Tuesday and H for Thursday.
            Assert.Equal("TH", zone.ToString());
            Assert.Equal(DayOfWeek.Tuesday, zone.GetFirstDeliveryDayOfWeek());
            // A zone with no days reports Saturday.
            Assert.Equal(DayOfWeek.Saturday, new ClientDeliveryZone().GetFirstDeliveryDayOfWeek());
            var first = new DateTime(2024, 3, 4);
            var last = new DateTime(2024, 3, 8);
            // The range text shows only the first and last dates of the list with a dash between
            // them; the middle date does not appear.
            Assert.Equal(first.ToShortDateString() + " - " + last.ToShortDateString(),
                ClientDeliveryZone.GetDeliveryDateRangeString(new List<DateTime> { first, new DateTime(2024, 3, 6), last }));
            Assert.Equal(string.Empty, ClientDeliveryZone.GetDeliveryDateRangeString(null));
        }

        [Fact]
        public void ExtraField4_ReadsValueAndFlag_AndWritesThemBack()
        {
            // The text splits on |: the first part is the value and the second the propagate flag,
            // and any further part is dropped when written back.
            var data = new AlvevioExtraField4Data("North|True|extra");
            Assert.Equal("North", data.Value);
            Assert.True(data.PropagateValueToChildQuotes);
            Assert.Equal("North|True", data.ToString());
            // A flag that does not read as a boolean leaves only the value when written back.
            Assert.Equal("South", new AlvevioExtraField4Data("South|maybe").ToString());
        }

        [Fact]
        public void LineBom_SumsItsAssembliesParts()
        {
            var bom = new LineBom
            {
                AssebmlyBomList = new List<AssebmlyBom>
                {
                    new AssebmlyBom { PartBomList = new List<PartBom> { new PartBom { ExtendedCost = 2.5f }, new PartBom { ExtendedCost = 1.5f } } },
                    new AssebmlyBom { PartBomList = new List<PartBom> { new PartBom { ExtendedCost = 6f } } },
                    new AssebmlyBom(),
                }
            };
            // 2.5 + 1.5 + 6 = 10; an assembly with no part list adds nothing, and an empty bill
            // totals 0.
            Assert.Equal(10.0, bom.TotalLineCost);
            Assert.Equal(0.0, new LineBom().TotalLineCost);
        }

        [Fact]
        public void TaskPreferences_AreSavedBesideTheProgram_AndLoadedBack()
        {
            // The file sits in the program's startup folder, so the finally block deletes it to
            // keep later runs from loading it.
            string file = Path.Combine(Application.StartupPath, WorkFlowTaskPreferenceHelper.WORKFLOW_TASK_PREFERENCE_FILE);
            try
            {
                WorkFlowTaskPreferenceHelper.SaveData(new WorkFlowTaskPreference { GroupTaskBy = "Quote", SortOrder = "Deadline", Columns = "Name,Status" });
                Assert.True(File.Exists(file));
                var loaded = WorkFlowTaskPreferenceHelper.LoadData();
                Assert.Equal(new[] { "Quote", "Deadline", "Name,Status" }, new[] { loaded.GroupTaskBy, loaded.SortOrder, loaded.Columns });
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
