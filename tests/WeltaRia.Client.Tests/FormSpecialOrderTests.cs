/*
 * Drives the modal special order form from a timer on the same message loop. The timer presses the
 * Drawing... button, types the file name into the file dialog that opens and accepts it, then
 * presses OK or Cancel on the form. The test writes a three-byte file and expects its bytes on the
 * line after OK and nothing after Cancel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Quotation;
using Xunit;

namespace WeltaRia.Client.Tests
{
    public class FormSpecialOrderTests
    {
        /// <summary>
        /// Yields every descendant depth-first, each control before its children, so buttons and
        /// combo boxes nested in panels are found.
        /// </summary>
        private static IEnumerable<Control> AllControls(Control parent)
        {
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(AllControls(c)));
        }

        /// <summary>
        /// As WeltaRia.Client's ShowSpecialOrderForm opens it on a new special order line (and keeps the line whatever the
        /// answer): a drawing file attached, then the answer; returns the line.
        /// </summary>
        private static clsLineItemMaster AttachDrawingThen(string file, string answer)
        {
            var line = new clsLineItemMaster();
            line.AddLineItem(new clsLineItem());
            using (var form = new FormSpecialOrder(null, line, true, false))
            using (var timer = new Timer { Interval = 20 })
            {
                form.Initialize();
                bool attached = false, chosen = false;
                // ShowDialog blocks the test, so all actions happen in ticks. A visible open form
                // other than this one is taken as the file dialog.
                timer.Tick += (s, e) =>
                {
                    Form fileDialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != form && f.Visible);
                    if (fileDialog != null)
                    {
                        // The file dialog can stay visible for a few ticks after its OK, so chosen
                        // stops the name from being typed and accepted twice.
                        if (chosen)
                            return;
                        chosen = true;
                        // The first combo box with editable text is taken as the file name box.
                        AllControls(fileDialog).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                        ((Button)fileDialog.AcceptButton).PerformClick();
                    }
                    else if (form.Visible && !attached)
                    {
                        attached = true;
                        // The click is posted rather than made here, so this tick returns before
                        // the file dialog's own modal loop starts and later ticks can reach that
                        // dialog.
                        form.BeginInvoke((Action)(() => AllControls(form).OfType<Button>().Single(b => b.Text == "Drawing...").PerformClick()));
                    }
                    else if (chosen)
                    {
                        // Stopped before the final click so no tick runs while the form is
                        // closing.
                        timer.Stop();
                        AllControls(form).OfType<Button>().Single(b => b.Text == answer).PerformClick();
                    }
                };
                timer.Start();
                form.ShowDialog();
            }
            return line;
        }

        [Fact]
        public void ADrawingAttachedToASpecialOrderLineIsKeptOnOkOnly()
        {
            // Written to the test folder; the finally block deletes it even when an assertion
            // fails.
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "special-order-drawing.bin");
            File.WriteAllBytes(file, new byte[] { 1, 2, 3 });
            try
            {
                clsLineItemMaster cancelled = AttachDrawingThen(file, "Cancel");
                Assert.False(cancelled.SpecialUnitDrawingSet);
                Assert.Null(cancelled.SpecialUnitDrawingNative);
                clsLineItemMaster accepted = AttachDrawingThen(file, "OK");
                Assert.True(accepted.SpecialUnitDrawingSet);
                Assert.Equal(new byte[] { 1, 2, 3 }, accepted.SpecialUnitDrawingNative);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
