/*
 * Checks the signature dialog that SignatureCaptureStatic.GetSignatures opens. The test passes
 * MessageBoxCloser.Answer the call together with a callback that is given the dialog. The callback
 * types the customer's name, draws one stroke in the first picture box and returns OK. Mouse input
 * goes through Control's protected handlers via reflection, and FindBox locates the box by walking
 * the dialog's controls depth-first.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using Xunit;
using ZALDETIA.IReportInterface;

namespace ZALDETIA.IReportInterface.Tests
{
    public class SignatureCaptureTests
    {
        private static void Mouse(Control box, string handler, int x, int y)
        {
            typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(box, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
        }

        /// <summary>
        /// The report viewer's Sign button (ZALDETIA.Reporting's Invoice, in tablet mode) takes the signatures: the customer
        /// signs the first box under the name typed above it; the user's box, left blank, gives no signature.
        /// </summary>
        [Fact]
        public void TheCustomersSignatureIsTakenUnderTheNameTypedAndABlankBoxGivesNone()
        {
            List<SignedDocumentSignature> signatures = null;
            MessageBoxCloser.Answer(() => signatures = SignatureCaptureStatic.GetSignatures("Job 7", "Ann User", 0, 0, 400, 500, null, 200, 80), dialog =>
            {
                dialog.Controls.Find("txtCustomer", true)[0].Text = "Bob Buyer";
                PictureBox box = FindBox(dialog);
                // Draws a stroke from (10, 10) to (60, 40); its midpoint, (35, 25), is the pixel
                // checked below for black.
                Mouse(box, "OnMouseDown", 10, 10);
                Mouse(box, "OnMouseMove", 60, 40);
                Mouse(box, "OnMouseUp", 60, 40);
                return DialogResult.OK;
            });

            // Only the customer's box was drawn in, so exactly one signature comes back.
            SignedDocumentSignature signature = Assert.Single(signatures);
            Assert.Equal("Bob Buyer", signature.Name);
            Assert.Equal(Color.Black.ToArgb(), ((Bitmap)signature.Image).GetPixel(35, 25).ToArgb());
        }

        private static PictureBox FindBox(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                // Checks the child itself, then its descendants, before moving to the next
                // sibling, so the first PictureBox in control order wins. Null means no box was
                // found.
                PictureBox box = child as PictureBox ?? FindBox(child);
                if (box != null)
                    return box;
            }
            return null;
        }
    }
}
