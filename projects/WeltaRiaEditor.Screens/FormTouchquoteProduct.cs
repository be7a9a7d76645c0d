/*
 * Dialog for creating or editing one touch-quote product. The constructors fill the step-set combo
 * box from DataAccess and, when editing, copy the product into the controls. Image and window-set
 * changes go straight onto _product as they are made. Name, backend name, sort order, the enabled
 * flag and step set stay in the controls until Accept. Accept runs Valid, then SaveData copies the
 * controls into _product, hands it to DataAccess and sets DialogResult to OK. Cancel closes
 * through the button's preset DialogResult and calls no data access.
 */
namespace WeltaRiaEditor
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Edits one touch-screen quoting product. All edits go to _product, and nothing is stored
    /// until Accept passes validation.
    /// </summary>
    public class FormTouchquoteProduct : System.Windows.Forms.Form
    {
        /// <summary>
        /// Shared application object whose DataAccess supplies the step sets, the duplicate
        /// backend-name check and the save.
        /// </summary>
        private EditorAppObject _appObject;
        /// <summary>
        /// The product being built; image and window-set edits land here at once, while control
        /// values are copied in only by SaveData.
        /// </summary>
        private TouchQuoteProduct _product;
        private IContainer components;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.TextBox txtBackendName;
        private System.Windows.Forms.Label lblBackendName;
        private System.Windows.Forms.ComboBox comboBoxStepSet;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonAccept;
        private System.Windows.Forms.CheckBox checkBoxEnabled;
        private System.Windows.Forms.NumericUpDown numericUpDownSortOrder;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.PictureBox pictureBoxImage;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Button buttonDeleteImage;
        private System.Windows.Forms.Button buttonSetImage;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton toolStripButtonWindowsets;

        /// <summary>
        /// Chains to the new-product constructor first, so step sets are already in the combo box
        /// when LoadProduct looks for a match. Edits then go to the object returned by Clone, not
        /// to the argument.
        /// </summary>
        public FormTouchquoteProduct(Icon icon, EditorAppObject appObject, TouchQuoteProduct product)
            : this(icon, appObject)
        {
            // Runs after the chained constructor, so this replaces the empty product created
            // there, and the Id that Valid passes to the duplicate check is the clone's.
            _product = product.Clone();

            // Fields are filled from the argument. The image and window sets that are later saved
            // come from _product.
            LoadProduct(product);
        }

        /// <summary>
        /// Used directly for a new product and chained by the editing constructor;
        /// InitializeComponent must run first so the checkbox and combo box exist before they are
        /// set.
        /// </summary>
        public FormTouchquoteProduct(Icon icon, EditorAppObject appObject)
        {
            InitializeComponent();
            this.Icon = icon;
            _appObject = appObject;

            // For an edit this object is discarded by the other constructor; for a new product it
            // is the one eventually saved.
            _product = new TouchQuoteProduct();

            // New products default to enabled. For an existing product, LoadProduct overwrites
            // this.
            checkBoxEnabled.Checked = true;

            // Runs once per form; a second call would add every step set to the combo box again.
            LoadSteps();
        }

        private void LoadProduct(TouchQuoteProduct product)
        {
            txtName.Text = product.DisplayName;
            txtBackendName.Text = product.BackendName;
            // NumericUpDown throws if SortOrder is outside Minimum..Maximum (Maximum is 32000).
            numericUpDownSortOrder.Value = product.SortOrder;
            checkBoxEnabled.Checked = product.Enabled;

            // Matches on ID. If no step set matches, nothing is selected, and Valid will demand a
            // choice before saving.
            foreach (AvailableStepSetInformation stepSetInformation in comboBoxStepSet.Items)
            {
                if (stepSetInformation.ID == product.StepSetID)
                {
                    // The matched object is already one of the combo box items, so assigning it
                    // selects that entry.
                    comboBoxStepSet.SelectedItem = stepSetInformation;
                    break;
                }
            }

            // Shows the argument's stored image; if those bytes do not decode, ByteToImage throws
            // and the exception leaves the constructor.
            LoadImage(product);
        }

        private void LoadImage(TouchQuoteProduct product)
        {
            if (product.Image != null)
            {
                pictureBoxImage.Image = ByteToImage(product.Image);
            }
            else
            {
                // Clearing matters when this runs as a restore, for example after a rejected file
                // when the product had no image before.
                pictureBoxImage.Image = null;
            }
        }

        /// <summary>
        /// The items are the AvailableStepSetInformation objects themselves, which is what
        /// LoadProduct compares against and SaveData casts back.
        /// </summary>
        private void LoadSteps()
        {
            List<AvailableStepSetInformation> stepSets = _appObject.DataAccess.GetAvailableStepSets();
            foreach (AvailableStepSetInformation stepSetInformation in stepSets)
            {
                comboBoxStepSet.Items.Add(stepSetInformation);
            }
        }

        /// <summary>
        /// A Bitmap built from a stream needs that stream for its whole lifetime, so the stream is
        /// left open. Bytes that are not a decodable image make the constructor throw.
        /// </summary>
        private Bitmap ByteToImage(byte[] blob)
        {
            System.IO.MemoryStream mStream = new System.IO.MemoryStream();
            byte[] pData = blob;
            mStream.Write(pData, 0, pData.Length);
            // The false argument turns off ICM colour correction when decoding.
            return new Bitmap(mStream, false);
        }

        private void buttonSetImage_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                ofd.CheckFileExists = true;
                ofd.CheckPathExists = true;
                ofd.Filter = "Image Files(*.BMP;*.JPG;*.PNG)|*.BMP;*.JPG;*.PNG";
                ofd.FilterIndex = 0;
                ofd.Multiselect = false;
                ofd.RestoreDirectory = true;
                ofd.Title = "Select image";

                // Cancelling the file dialog leaves both the product and the picture box
                // unchanged.
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    // The file's bytes are stored unchanged and assigned before decoding. If
                    // they do not decode, the previous image comes back, so they are never saved.
                    byte[] previous = _product.Image;
                    // A read failure here is not an ArgumentException, so it is not handled by the
                    // catch below.
                    _product.Image = System.IO.File.ReadAllBytes(ofd.FileName);

                    try
                    {
                        LoadImage(_product);
                    }
                    catch (ArgumentException)
                    {
                        _product.Image = previous;
                        // Redisplays whatever was there before, including an empty picture box
                        // when previous was null.
                        LoadImage(_product);
                        MessageBox.Show(this, "The selected file is not a readable image");
                    }
                }
            }
        }

        private void buttonDeleteImage_Click(object sender, EventArgs e)
        {
            // Only clears the working copy. The stored product changes only when Accept saves.
            _product.Image = null;

            // The picture box is cleared directly, since LoadImage is not needed when the image is
            // simply removed.
            pictureBoxImage.Image = null;
        }

        private void buttonAccept_Click(object sender, EventArgs e)
        {
            // On invalid input the dialog stays open. DialogResult becomes OK only after the save
            // returns, so a failed save never reports OK.
            if (Valid())
            {
                SaveData();

                // Setting DialogResult on a modal form closes it, so the caller sees OK only after
                // a completed save.
                DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// Stops at the first failing check and focuses that field. Whitespace-only names are
        /// rejected, but surrounding spaces are kept as typed.
        /// </summary>
        private bool Valid()
        {
            if (string.IsNullOrWhiteSpace(txtName.Text))
            {
                MessageBox.Show(this, "A name is required");
                txtName.Focus();
                return false;
            }
            else if (string.IsNullOrWhiteSpace(txtBackendName.Text))
            {
                MessageBox.Show(this, "A backend name is required");
                txtBackendName.Focus();
                return false;
            }
            else if (_appObject.DataAccess.IsDuplicateTouchquoteProduct(_product.Id, txtBackendName.Text))
            {
                MessageBox.Show(this, "This backend name is already in use");
                txtBackendName.Focus();
                return false;
            }
            else if (comboBoxStepSet.SelectedItem == null)
            {
                MessageBox.Show(this, "A step set is required");
                comboBoxStepSet.Focus();
                return false;
            }

            return true;
        }

        private void SaveData()
        {
            _product.BackendName = txtBackendName.Text;
            _product.DisplayName = txtName.Text;
            _product.Enabled = checkBoxEnabled.Checked;
            // Maximum is 32000, so the converted value stays well inside the int range at the
            // upper end.
            _product.SortOrder = Convert.ToInt32(numericUpDownSortOrder.Value);
            // The cast is safe only because Valid rejects a null SelectedItem.
            _product.StepSetID = ((AvailableStepSetInformation)comboBoxStepSet.SelectedItem).ID;

            // The finally block restores the cursor even if the save throws. The exception still
            // reaches the Accept handler.
            Cursor = Cursors.WaitCursor;

            try
            {
                // The save call takes a list, so the single product is wrapped in a one-element
                // list.
                _appObject.DataAccess.SaveTouchQuoteProducts(new List<TouchQuoteProduct> { _product });
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        private void toolStripButtonWindowsets_Click(object sender, EventArgs e)
        {
            // Window sets are replaced only on OK. Cancelling keeps the previous list, and either
            // way they are stored only when Accept saves.
            using (FormTouchQuoteProductWindowsets form = new FormTouchQuoteProductWindowsets(Icon, _appObject, _product.Windowsets))
            {
                // Passing this as owner keeps the window-set dialog modal over this form.
                if (form.ShowDialog(this) == DialogResult.OK)
                {
                    // The product takes the list the dialog returns in place of the one it was
                    // given.
                    _product.Windowsets = form.Windowsets;
                }
            }
        }

        /// <summary>
        /// Releases designer-created components along with the form; the controls themselves are
        /// disposed through base.Dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls, applies sizes, positions and texts from the form's resource file
        /// and wires the Click handlers. AcceptButton lets Enter trigger buttonAccept_Click,
        /// CancelButton lets Escape close with Cancel, and the combo box is a DropDownList, so only
        /// listed step sets can be chosen.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormTouchquoteProduct));
            panel1 = new System.Windows.Forms.Panel();
            toolStrip1 = new System.Windows.Forms.ToolStrip();
            toolStripButtonWindowsets = new System.Windows.Forms.ToolStripButton();
            panel2 = new System.Windows.Forms.Panel();
            buttonCancel = new System.Windows.Forms.Button();
            buttonAccept = new System.Windows.Forms.Button();
            panel3 = new System.Windows.Forms.Panel();
            groupBox1 = new System.Windows.Forms.GroupBox();
            panel5 = new System.Windows.Forms.Panel();
            pictureBoxImage = new System.Windows.Forms.PictureBox();
            panel4 = new System.Windows.Forms.Panel();
            buttonDeleteImage = new System.Windows.Forms.Button();
            buttonSetImage = new System.Windows.Forms.Button();
            numericUpDownSortOrder = new System.Windows.Forms.NumericUpDown();
            checkBoxEnabled = new System.Windows.Forms.CheckBox();
            comboBoxStepSet = new System.Windows.Forms.ComboBox();
            label2 = new System.Windows.Forms.Label();
            label1 = new System.Windows.Forms.Label();
            txtName = new System.Windows.Forms.TextBox();
            lblName = new System.Windows.Forms.Label();
            txtBackendName = new System.Windows.Forms.TextBox();
            lblBackendName = new System.Windows.Forms.Label();
            panel1.SuspendLayout();
            toolStrip1.SuspendLayout();
            panel2.SuspendLayout();
            panel3.SuspendLayout();
            groupBox1.SuspendLayout();
            panel5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(pictureBoxImage)).BeginInit();
            panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownSortOrder)).BeginInit();
            SuspendLayout();
            // 
            // panel1
            // 
            panel1.Controls.Add(toolStrip1);
            resources.ApplyResources(panel1, "panel1");
            panel1.Name = "panel1";
            // 
            // toolStrip1
            // 
            toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            toolStripButtonWindowsets});
            resources.ApplyResources(toolStrip1, "toolStrip1");
            toolStrip1.Name = "toolStrip1";
            // 
            // toolStripButtonWindowsets
            // 
            resources.ApplyResources(toolStripButtonWindowsets, "toolStripButtonWindowsets");
            toolStripButtonWindowsets.Name = "toolStripButtonWindowsets";
            toolStripButtonWindowsets.Click += toolStripButtonWindowsets_Click;
            // 
            // panel2
            // 
            panel2.Controls.Add(buttonCancel);
            panel2.Controls.Add(buttonAccept);
            resources.ApplyResources(panel2, "panel2");
            panel2.Name = "panel2";
            // 
            // buttonCancel
            // 
            resources.ApplyResources(buttonCancel, "buttonCancel");
            buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            buttonCancel.Name = "buttonCancel";
            buttonCancel.UseVisualStyleBackColor = true;
            // 
            // buttonAccept
            // 
            resources.ApplyResources(buttonAccept, "buttonAccept");
            buttonAccept.Name = "buttonAccept";
            buttonAccept.UseVisualStyleBackColor = true;
            buttonAccept.Click += buttonAccept_Click;
            // 
            // panel3
            // 
            panel3.Controls.Add(groupBox1);
            panel3.Controls.Add(numericUpDownSortOrder);
            panel3.Controls.Add(checkBoxEnabled);
            panel3.Controls.Add(comboBoxStepSet);
            panel3.Controls.Add(label2);
            panel3.Controls.Add(label1);
            panel3.Controls.Add(txtName);
            panel3.Controls.Add(lblName);
            panel3.Controls.Add(txtBackendName);
            panel3.Controls.Add(lblBackendName);
            resources.ApplyResources(panel3, "panel3");
            panel3.Name = "panel3";
            // 
            // groupBox1
            // 
            resources.ApplyResources(groupBox1, "groupBox1");
            groupBox1.Controls.Add(panel5);
            groupBox1.Controls.Add(panel4);
            groupBox1.Name = "groupBox1";
            groupBox1.TabStop = false;
            // 
            // panel5
            // 
            panel5.Controls.Add(pictureBoxImage);
            resources.ApplyResources(panel5, "panel5");
            panel5.Name = "panel5";
            // 
            // pictureBoxImage
            // 
            resources.ApplyResources(pictureBoxImage, "pictureBoxImage");
            pictureBoxImage.Name = "pictureBoxImage";
            pictureBoxImage.TabStop = false;
            // 
            // panel4
            // 
            panel4.Controls.Add(buttonDeleteImage);
            panel4.Controls.Add(buttonSetImage);
            resources.ApplyResources(panel4, "panel4");
            panel4.Name = "panel4";
            // 
            // buttonDeleteImage
            // 
            resources.ApplyResources(buttonDeleteImage, "buttonDeleteImage");
            buttonDeleteImage.Name = "buttonDeleteImage";
            buttonDeleteImage.UseVisualStyleBackColor = true;
            buttonDeleteImage.Click += buttonDeleteImage_Click;
            // 
            // buttonSetImage
            // 
            resources.ApplyResources(buttonSetImage, "buttonSetImage");
            buttonSetImage.Name = "buttonSetImage";
            buttonSetImage.UseVisualStyleBackColor = true;
            buttonSetImage.Click += buttonSetImage_Click;
            // 
            // numericUpDownSortOrder
            // 
            resources.ApplyResources(numericUpDownSortOrder, "numericUpDownSortOrder");
            numericUpDownSortOrder.Maximum = new decimal(new int[] {
            32000,
            0,
            0,
            0});
            numericUpDownSortOrder.Name = "numericUpDownSortOrder";
            // 
            // checkBoxEnabled
            // 
            resources.ApplyResources(checkBoxEnabled, "checkBoxEnabled");
            checkBoxEnabled.Name = "checkBoxEnabled";
            checkBoxEnabled.UseVisualStyleBackColor = true;
            // 
            // comboBoxStepSet
            // 
            resources.ApplyResources(comboBoxStepSet, "comboBoxStepSet");
            comboBoxStepSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            comboBoxStepSet.FormattingEnabled = true;
            comboBoxStepSet.Name = "comboBoxStepSet";
            // 
            // label2
            // 
            resources.ApplyResources(label2, "label2");
            label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(label1, "label1");
            label1.Name = "label1";
            // 
            // txtName
            // 
            resources.ApplyResources(txtName, "txtName");
            txtName.Name = "txtName";
            // 
            // lblName
            // 
            resources.ApplyResources(lblName, "lblName");
            lblName.Name = "lblName";
            // 
            // txtBackendName
            // 
            resources.ApplyResources(txtBackendName, "txtBackendName");
            txtBackendName.Name = "txtBackendName";
            // 
            // lblBackendName
            // 
            resources.ApplyResources(lblBackendName, "lblBackendName");
            lblBackendName.Name = "lblBackendName";
            // 
            // FormTouchquoteProduct
            // 
            AcceptButton = buttonAccept;
            resources.ApplyResources(this, "$this");
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = buttonCancel;
            Controls.Add(panel3);
            Controls.Add(panel2);
            Controls.Add(panel1);
            Name = "FormTouchquoteProduct";
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            toolStrip1.ResumeLayout(false);
            toolStrip1.PerformLayout();
            panel2.ResumeLayout(false);
            panel3.ResumeLayout(false);
            panel3.PerformLayout();
            groupBox1.ResumeLayout(false);
            panel5.ResumeLayout(false);
            panel5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(pictureBoxImage)).EndInit();
            panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(numericUpDownSortOrder)).EndInit();
            ResumeLayout(false);
        }
    }
}
