using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    partial class FormChangeRunStatus
    {
        private System.Windows.Forms.HelpProvider hpHelpProvider = null;
        private const string HELP_FILE_NAME = @"CalnoVio.chm";
        private const string HELP_FILE_TOPIC = @"CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private ProductionRunStatus m_oStatus;
        private bool m_bUpdateWOStatus;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboBoxStatus;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox checkBoxUpdateWO;
    

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// The status of the production run being edited
        /// </summary>
        public ProductionRunStatus Status
        {
            get
            {
                return m_oStatus;
            }
            set
            {
                for (int i = 0; i < comboBoxStatus.Items.Count;i++)
                {
                    //select the item whose value matches what we were given
                    if( ((Status)comboBoxStatus.Items[i]).Value == (int)value)
                    {
                        comboBoxStatus.SelectedIndex = i;
                        return;
                    }
                }
            }
        }

        public bool UpdateWOStatus
        {
            get { return m_bUpdateWOStatus; }
            set { checkBoxUpdateWO.Checked = value; }
        }
     
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.comboBoxStatus = new System.Windows.Forms.ComboBox();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.checkBoxUpdateWO = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(4, 84);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(64, 14);
            this.label1.TabIndex = 11;
            this.label1.Text = "Status";
            // 
            // comboBoxStatus
            // 
            this.comboBoxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxStatus.Location = new System.Drawing.Point(68, 84);
            this.comboBoxStatus.Name = "comboBoxStatus";
            this.comboBoxStatus.Size = new System.Drawing.Size(160, 21);
            this.comboBoxStatus.TabIndex = 10;
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(148, 136);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 9;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(68, 136);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 8;
            this.buttonOK.Text = "OK";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.Color.White;
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(236, 60);
            this.label2.TabIndex = 12;
            this.label2.Text = "Note: Changing the status of a production run may overwrite the current status of" +
                " the work orders on that run.  Uncheck the checkbox below to prevent this from h" +
                "appening.";
            // 
            // checkBoxUpdateWO
            // 
            this.checkBoxUpdateWO.Location = new System.Drawing.Point(68, 108);
            this.checkBoxUpdateWO.Name = "checkBoxUpdateWO";
            this.checkBoxUpdateWO.Size = new System.Drawing.Size(156, 24);
            this.checkBoxUpdateWO.TabIndex = 13;
            this.checkBoxUpdateWO.Text = "Update Work Order Status";
            // 
            // FormChangeRunStatus
            // 
            this.AcceptButton = this.buttonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(236, 171);
            this.Controls.Add(this.checkBoxUpdateWO);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.comboBoxStatus);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormChangeRunStatus";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Change Run Status";
            this.ResumeLayout(false);

        }

        #endregion

        private void Initialize()
        {
            comboBoxStatus.BeginUpdate();
            Status stat = new Status();
            stat.DisplayName = "Not Started";
            stat.Value = (int)ProductionRunStatus.NotStarted;
            comboBoxStatus.Items.Add(stat);
            stat = new Status();
            stat.DisplayName = "In Production";
            stat.Value = (int)ProductionRunStatus.InProduction;
            comboBoxStatus.Items.Add(stat);
            stat = new Status();
            stat.DisplayName = "Complete";
            stat.Value = (int)ProductionRunStatus.Complete;
            comboBoxStatus.Items.Add(stat);
            comboBoxStatus.SelectedIndex = 0;
            comboBoxStatus.EndUpdate();
        }
        private void buttonOK_Click(object sender, System.EventArgs e)
        {
            //set the status from the combobox and close the dialog
            Status selectedStatus = comboBoxStatus.SelectedItem as Status;
            if (selectedStatus != null)
            {
                m_oStatus = (ProductionRunStatus)selectedStatus.Value;
                m_bUpdateWOStatus = checkBoxUpdateWO.Checked;
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            else
            {
                ZALDETIABox.Show("Please select a valid status to continue.", "Error",
                           MessageBoxButtons.OK);
            }
        }

        private void buttonCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
