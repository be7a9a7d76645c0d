using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using Xunit;

namespace ZALDETIA.SchedulerNET.ShippingRevised.Tests
{
    public class ShipmentDocumentsTests
    {
        /// <summary>The shipment's photos and signed documents, as the scheduler database's queries give them.</summary>
        private class DocumentsData : BaseDataAccess
        {
            public byte[] Pdf;

            public override DataSet GetShipmentAttachments(int ShipmentID)
            {
                DataSet set = new DataSet();
                set.Tables.Add().Columns.Add("File Path");
                return set;
            }

            public override DataSet GetShipmentSignedDocuments(int ShipmentID)
            {
                DataSet set = new DataSet();
                DataTable documents = set.Tables.Add();
                documents.Columns.Add("Time Stamp", typeof(DateTime));
                documents.Columns.Add("Document", typeof(byte[]));
                documents.Rows.Add(DateTime.Now, Zip.ZipData(Pdf));
                return set;
            }
        }

        /// <summary>
        /// The shipment summary's photos and signed documents window: Save To Local writes the chosen signed document,
        /// unzipped, where the user saves it (it read the bytes from a grid column, which Mono's grid does not make for bytes).
        /// </summary>
        [Fact]
        public void TheShipmentsSignedDocumentIsSavedUnzippedWhereTheUserChooses()
        {
            string target = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".pdf");
            DocumentsData data = new DocumentsData { Pdf = new byte[] { 37, 80, 68, 70, 1, 2, 3 } };
            using (frmShowPhotosAndSignedDocs window = new frmShowPhotosAndSignedDocs(data, 7))
            {
                window.Show();
                ((TabControl)window.Controls.Find("tabControl1", true)[0]).SelectedIndex = 1;
                DataGridView documents = (DataGridView)window.Controls.Find("dgvSignedDocs", true)[0];
                documents.Rows[0].Selected = true;
                MessageBoxCloser.Answer(() => ((Button)window.Controls.Find("btnSaveToLocalSignedDoc", true)[0]).PerformClick(), dialog =>
                {
                    dialog.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = target;
                    dialog.Controls.OfType<Button>().First(b => b.Text.Contains("Save")).PerformClick();
                    return DialogResult.OK;
                });
            }

            Assert.Equal(new byte[] { 37, 80, 68, 70, 1, 2, 3 }, File.ReadAllBytes(target));
            File.Delete(target);
        }
    }
}
