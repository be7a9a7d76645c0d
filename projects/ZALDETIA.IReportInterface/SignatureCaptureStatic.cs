using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.IReportInterface
{
    /// <summary>Takes the signatures of a document by pen or finger.</summary>
    public static class SignatureCaptureStatic
    {
        /// <summary>
        /// Shows a window at the given bounds, titled with the job, with a box (SignatureWidth by
        /// SignatureHeight) for the customer, whose name is typed above it, and one for the user.
        /// Returns a signature for each box signed, or null when the window is cancelled.
        /// </summary>
        public static List<SignedDocumentSignature> GetSignatures(string JobName, string UserFullName, int Left, int Top, int Width, int Height, Icon FormIcon,
            int SignatureWidth, int SignatureHeight)
        {
            using (Form oForm = new Form())
            {
                oForm.Text = JobName;
                oForm.Icon = FormIcon;
                oForm.StartPosition = FormStartPosition.Manual;
                oForm.Bounds = new Rectangle(Left, Top, Width, Height);
                FlowLayoutPanel oPanel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoScroll = true };
                TextBox txtCustomer = new TextBox { Width = SignatureWidth, Name = "txtCustomer" };
                Bitmap oCustomer = AddSignatureBox(oPanel, txtCustomer, SignatureWidth, SignatureHeight);
                Bitmap oUser = AddSignatureBox(oPanel, new Label { Text = UserFullName, AutoSize = true }, SignatureWidth, SignatureHeight);
                Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Name = "btnOK" };
                Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Name = "btnCancel" };
                oPanel.Controls.Add(btnOK);
                oPanel.Controls.Add(btnCancel);
                oForm.AcceptButton = btnOK;
                oForm.CancelButton = btnCancel;
                oForm.Controls.Add(oPanel);
                if (oForm.ShowDialog() != DialogResult.OK)
                {
                    return null;
                }
                List<SignedDocumentSignature> oSignatures = new List<SignedDocumentSignature>();
                if (oCustomer.Tag != null)
                    oSignatures.Add(new SignedDocumentSignature { Name = txtCustomer.Text, SignatureDate = DateTime.Now, Image = oCustomer });
                if (oUser.Tag != null)
                    oSignatures.Add(new SignedDocumentSignature { Name = UserFullName, SignatureDate = DateTime.Now, Image = oUser });
                return oSignatures;
            }
        }

        /// <summary>Adds the caption and a box drawn on with the mouse; the bitmap's Tag is set once it is drawn on.</summary>
        private static Bitmap AddSignatureBox(FlowLayoutPanel Panel, Control Caption, int Width, int Height)
        {
            Bitmap oSignature = new Bitmap(Math.Max(Width, 1), Math.Max(Height, 1));
            using (Graphics g = Graphics.FromImage(oSignature))
                g.Clear(Color.White);
            PictureBox oBox = new PictureBox { Image = oSignature, Size = oSignature.Size, BorderStyle = BorderStyle.FixedSingle };
            Point? pLast = null;
            oBox.MouseDown += (sender, e) => pLast = e.Location;
            oBox.MouseUp += (sender, e) => pLast = null;
            oBox.MouseMove += (sender, e) =>
            {
                if (pLast != null)
                {
                    using (Graphics g = Graphics.FromImage(oSignature))
                    using (Pen oPen = new Pen(Color.Black, 2))
                        g.DrawLine(oPen, pLast.Value, e.Location);
                    oSignature.Tag = true;
                    pLast = e.Location;
                    oBox.Invalidate();
                }
            };
            Panel.Controls.Add(Caption);
            Panel.Controls.Add(oBox);
            return oSignature;
        }
    }
}
