/*
 * Shows a DXFImportControl as a fixed dialog and turns its outcome into the form's DialogResult.
 * When the control reports completion, the imported items are stored and the form closes with OK;
 * when it reports a cancel, the form closes with Cancel. The caller reads ImportedModels and the
 * two checkbox states afterwards.
 */
using System;
using System.Windows.Forms;

using ZALDETIA.EDMLDesigner.Controls;

namespace WeltaRiaEditor
{
    public partial class ImportForm : Form
    {
        private DXFImportItem[] oImportedModels;

        #region Constructors

        public ImportForm()
        {
            InitializeComponent();
        }

        #endregion

        #region Public access members

        /// <summary>
        /// Stays null until the import completes, so it is null after a cancel.
        /// </summary>
        public DXFImportItem[] ImportedModels
        {
            get
            {
                return oImportedModels;
            }
            protected set
            {
                if (oImportedModels != value)
                {
                    oImportedModels = value;
                }
            }
        }

        /// <summary>
        /// Read live from the control, giving its state when this is read.
        /// </summary>
        public bool SetAutoCalculateShapeChecked
        {
            get { return oDXFImport.SetAutoCalculateShapeChecked; }
        }

        public bool SetCloseShapeChecked
        {
            get { return oDXFImport.SetCloseShapeChecked; }
        }

        #endregion

        #region Event handlers

        private void oDXFImport_Load(object sender, EventArgs e)
        {
            return;
        }

        private void oDXFImport_Canceled(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void oDXFImport_DXFImportComplete(object sender, DXFImportCompleteEventArgs e)
        {
            ImportedModels = e.ImportedModels;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        #endregion
    }
}
