/*
 * Shows a shipment's photo attachments and signed documents in two read-only grids, each with View
 * and Save to Local actions. The two-argument constructor fetches both data sets through the
 * data-access object and binds the first table of each to its grid. For photo rows, the
 * StorageType value decides whether an action uses a local file path or a blob URL. That URL is
 * built from the storage account and container in the scheduler configuration. Signed documents
 * are kept compressed in the row data, are unzipped into a temporary .pdf file, and are then
 * opened or copied like a local file.
 */
using System;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public partial class frmShowPhotosAndSignedDocs : Form
    {
        /// <summary>
        /// Read at click time by the Azure helpers, which take the storage account and container
        /// names from its configuration.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private int m_iShipmentID;

        #region |  constructor  |
        /// <summary>
        /// Creates the form with empty grids; no data is loaded and the data-access field is left
        /// unset.
        /// </summary>
        public frmShowPhotosAndSignedDocs()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Both grids are filled before the form is shown, so an exception from either data call
        /// surfaces from this constructor.
        /// </summary>
        public frmShowPhotosAndSignedDocs(BaseDataAccess dataAccess, int shipmentID)
        {
            InitializeComponent();
            m_oDataAccess = dataAccess;
            m_iShipmentID = shipmentID;

            // Load photo data
            DataSet ds = m_oDataAccess.GetShipmentAttachments(shipmentID);
            LoadPhotos(ds);

            // Load signed document data
            DataSet ds2 = m_oDataAccess.GetShipmentSignedDocuments(shipmentID);
            LoadSignedDocs(ds2);
        }
        #endregion

        /// <summary>
        /// Binds the first table through a new BindingSource. With AutoGenerateColumns on, the
        /// grid's columns take the table's column names, so the header checks below and the "File
        /// Path" and "StorageType" cell lookups in the click handlers depend on those exact names.
        /// </summary>
        private void LoadPhotos(DataSet items)
        {
            dgvPhotos.AutoGenerateColumns = true;
            BindingSource bsData = new BindingSource();
            bsData.DataSource = items.Tables[0];
            dgvPhotos.DataSource = bsData;
            dgvPhotos.Refresh();

            // Hide the AttachmentType, ShipmentID, StorageType columns
            foreach (DataGridViewColumn oCol in dgvPhotos.Columns)
            {
                // A hidden column stays in the grid, so the click handlers can still read
                // StorageType from the selected row's cells.
                if (oCol.HeaderText == "AttachmentType" || oCol.HeaderText == "ShipmentID" || oCol.HeaderText == "StorageType")
                {
                    oCol.Visible = false;
                }
            }
        }

        /// <summary>
        /// Binds the signed document table the same way LoadPhotos binds attachments.
        /// </summary>
        private void LoadSignedDocs(DataSet items)
        {
            dgvSignedDocs.AutoGenerateColumns = true;
            BindingSource bsData = new BindingSource();
            bsData.DataSource = items.Tables[0];
            dgvSignedDocs.DataSource = bsData;
            dgvSignedDocs.Refresh();

            // Hide the Document column
            foreach (DataGridViewColumn oCol in dgvSignedDocs.Columns)
            {
                // Document holds the compressed bytes, which the signed-doc handlers read from the
                // row's data (Mono's grid makes no column for bytes), so it stays hidden. Only the
                // first match is hidden.
                if (oCol.HeaderText == "Document")
                {
                    oCol.Visible = false;
                    break;
                }
            }

            // Lets Time Stamp take the remaining grid width, while the other columns keep the
            // grid's AllCells sizing.
            dgvSignedDocs.Columns["Time Stamp"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
        }

        #region | button  |
        /// <summary>
        /// Acts only when exactly one row is selected. A StorageType equal to Local means File Path
        /// is a path on disk; any other value treats it as a blob name in the configured container.
        /// </summary>
        private void btnViewPhoto_Click(object sender, EventArgs e)
        {
            if (dgvPhotos.SelectedRows.Count != 1)
                return;

            string sFile = Convert.ToString(dgvPhotos.SelectedRows[0].Cells["File Path"].Value);
            if (Convert.ToInt32(dgvPhotos.SelectedRows[0].Cells["StorageType"].Value) == (int)ShipmentAttachmentAzureStorageEnum.Local)
            {
                OpenFile(sFile);
            }
            else
            {
                OpenFileFromAzure(sFile);
            }
        }

        /// <summary>
        /// A local file is copied through a save dialog, while a blob is downloaded, decoded as an
        /// image and re-encoded in the chosen format.
        /// </summary>
        private void btnSaveToLocalPhoto_Click(object sender, EventArgs e)
        {
            if (dgvPhotos.SelectedRows.Count != 1)
                return;
            
            string sFile = Convert.ToString(dgvPhotos.SelectedRows[0].Cells["File Path"].Value);

            // Check the StorageType column to determine if the file is local or Azure
            if (Convert.ToInt32(dgvPhotos.SelectedRows[0].Cells["StorageType"].Value) == (int)ShipmentAttachmentAzureStorageEnum.Local)
            {
                CopyFileToLocal(sFile);
            }
            else
            {
                SavePhotoToLocalFromAzure(sFile);
            }
            
        }

        private void btnViewSignedDoc_Click(object sender, EventArgs e)
        {
            if (dgvSignedDocs.SelectedRows.Count != 1)
                return;

            // A DBNull value yields null through "as", so a row without a document does nothing.
            byte[] data = ((DataRowView)dgvSignedDocs.SelectedRows[0].DataBoundItem)["Document"] as byte[];
            // unzip and write the data to a file
            if (data != null)
            {
                // The unzipped bytes are written under a new GUID name in the temp folder, so each
                // view creates its own file and repeated views never collide.
                byte[] output = Zip.UnZipDataByte(data);
                string sFile = Path.GetTempPath() + Guid.NewGuid().ToString() + ".pdf";
                File.WriteAllBytes(sFile, output);
                // The temp file now exists, so OpenFile's existence check passes and the shell
                // opens the .pdf with its associated program.
                OpenFile(sFile);
            }
        }

        /// <summary>
        /// Repeats the temp-file step from viewing, then passes the temp path to CopyFileToLocal,
        /// which offers a save dialog with a .pdf default extension.
        /// </summary>
        private void btnSaveToLocalSignedDoc_Click(object sender, EventArgs e)
        {
            if (dgvSignedDocs.SelectedRows.Count != 1)
                return;

            byte[] data = ((DataRowView)dgvSignedDocs.SelectedRows[0].DataBoundItem)["Document"] as byte[];
            // unzip and write the data to a file
            if (data != null)
            {
                byte[] output = Zip.UnZipDataByte(data);
                string sFile = Path.GetTempPath() + Guid.NewGuid().ToString() + ".pdf";
                File.WriteAllBytes(sFile, output);
                CopyFileToLocal(sFile);
            }
        }
        #endregion

        #region | help methods |
        /// <summary>
        /// Rejects a null, empty or nonexistent path with a message; otherwise it asks the shell to
        /// start the file's associated program.
        /// </summary>
        private static void OpenFile(string sourceFilePath)
        {
            if (string.IsNullOrEmpty(sourceFilePath) || !File.Exists(sourceFilePath))
            {
                MessageBox.Show(
                    "The file path is not valid or the file was not found.");
                return;
            }

            System.Diagnostics.Process.Start(sourceFilePath);
        }

        /// <summary>
        /// The default extension is taken from the last dot onward, e.g. "C:\a\b.jpg" gives ".jpg".
        /// File.Copy overwrites the chosen target if it already exists.
        /// </summary>
        private static void CopyFileToLocal(string sourceFilePath)
        {
            if (string.IsNullOrEmpty(sourceFilePath) || !File.Exists(sourceFilePath))
            {
                MessageBox.Show(
                    "The file path is not valid or the file was not found.");
                return;
            }

            using (SaveFileDialog sfd = new SaveFileDialog())
            {
                string ext = sourceFilePath.Substring(sourceFilePath.LastIndexOf("."));
                sfd.DefaultExt = ext;

                if (sfd.ShowDialog() == DialogResult.OK)
                {
                    string localPhotoPath = sfd.FileName;
                    File.Copy(sourceFilePath, localPhotoPath, true);
                }
            }
        }

        /// <summary>
        /// Rather than downloading, this hands the blob URL to the shell. The account name forms
        /// the host under blob.core.windows.net, followed by the container and the grid's file name
        /// as given.
        /// </summary>
        private void OpenFileFromAzure(string fileName)
        {
            string storageAccountName = m_oDataAccess.SchedulerConfiguration.ShipmentAttachmentAzureStorageAccount;
            string containerName = m_oDataAccess.SchedulerConfiguration.ShipmentAttachmentAzureContainer;

            if (string.IsNullOrEmpty(storageAccountName) || string.IsNullOrEmpty(containerName))
            {
                MessageBox.Show("Invalid Azure account configuration. Unable to load image.");
                return;
            }

            System.Diagnostics.Process.Start(string.Format("https://{0}.blob.core.windows.net/{1}/{2}", storageAccountName, containerName, fileName));
        }

        /// <summary>
        /// The blob is downloaded and decoded into a Bitmap before the dialog appears. So a network
        /// or decode error is raised before the user picks a location, and cancelling the dialog
        /// simply discards the image.
        /// </summary>
        private void SavePhotoToLocalFromAzure(string fileName)
        {
            string storageAccountName = m_oDataAccess.SchedulerConfiguration.ShipmentAttachmentAzureStorageAccount;
            string containerName = m_oDataAccess.SchedulerConfiguration.ShipmentAttachmentAzureContainer;

            if (string.IsNullOrEmpty(storageAccountName) || string.IsNullOrEmpty(containerName))
            {
                MessageBox.Show("Invalid Azure account configuration. Unable to load image.");
                return;
            }

            string urlPath = string.Format("https://{0}.blob.core.windows.net/{1}/{2}", storageAccountName, containerName, fileName);

            using (WebClient client = new WebClient())
            {
                using (Stream imgStream = client.OpenRead(urlPath))
                {
                    using (Bitmap tempBitmap = new Bitmap(imgStream))
                    {
                        using (SaveFileDialog sfd = new SaveFileDialog())
                        {
                            sfd.Filter = "JPEG (*.jpg,*.jpeg)|*.jpeg|PNG (*.png)|*.png|All files (*.*)|*.*";
                            sfd.DefaultExt = "jpeg";
                            sfd.AddExtension = true;
                            sfd.RestoreDirectory = true;

                            if (sfd.ShowDialog() == DialogResult.OK)
                            {
                                string localPhotoPath = sfd.FileName;
                                if (!string.IsNullOrEmpty(localPhotoPath))
                                {
                                    // FilterIndex is one-based: 1 is the JPEG entry, 2 is PNG, and
                                    // 3 (All files) falls through to the single-argument Save.
                                    if (sfd.FilterIndex == 1)
                                        tempBitmap.Save(localPhotoPath, ImageFormat.Jpeg);
                                    else if (sfd.FilterIndex == 2)
                                        tempBitmap.Save(localPhotoPath, ImageFormat.Png);
                                    else
                                        tempBitmap.Save(localPhotoPath);
                                }
                            }
                        }
                    }
                }
            }
        }
        #endregion
    }
}
