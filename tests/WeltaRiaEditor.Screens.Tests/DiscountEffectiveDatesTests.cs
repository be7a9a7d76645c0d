/*
 * Checks that the preset discount editor refuses a save whose effective periods share a day. It
 * primes the in-memory data access with the periods, clicks save and then inspects the message
 * shown, the dialog result and the recorded calls.
 */
using System;
using System.Windows.Forms;
using TormeVex;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class DiscountEffectiveDatesTests
    {
        [Fact]
        public void APresetDiscountWhosePeriodsMeetOnADayIsRefusedBeforeItIsSaved()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // The first period ends on January 31 and the second starts on it, so the two periods
            // meet on exactly one day.
            dataAccess.Answers["GetPresetDiscountEffectiveDates"] = new PresetDiscountEffectiveDateList
            {
                new PresetDiscountEffectiveDate { StartDate = new DateTime(2024, 1, 1), EndDate = new DateTime(2024, 1, 31), Percent = 0.1f },
                new PresetDiscountEffectiveDate { StartDate = new DateTime(2024, 1, 31), EndDate = DateTime.MaxValue, Percent = 0.2f },
            };
            using (var form = new WeltaRiaEditor.ClientDiscounts.EditPresetDiscount(new PresetDiscount { PresetDiscountID = Guid.NewGuid(), PresetName = "Spring", DiscountPercent = 0.1 }, EditorMemory.Editor(dataAccess)))
            {
                form.Show();
                // Answer runs the click, replies OK to each message box that comes up and returns
                // their texts for the assertion below.
                var said = MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("butSave", true)[0]).PerformClick(), f => DialogResult.OK);

                Assert.Equal(new[] { "There is date range overlap." }, said);
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
                Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "SavePresetDiscountEffectiveDates");
            }
        }
    }
}
