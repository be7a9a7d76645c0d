/*
 * A dialog for entering or editing one TreeTag's name, value and default value. The caller calls
 * Initialize with the tag and an edit flag, which fills the text boxes from that tag. OK writes
 * the boxes back into that same tag object, which ModifiedTag returns. For a new tag, OK first
 * asks the IsDuplicateTag subscriber and sets DialogResult only when it answers false.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.ConfiguratorAndEditor;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmTreeTag.
	/// </summary>
	public class frmTreeTag : System.Windows.Forms.Form
	{
		bool m_bIsEdit = false;
		TreeTag m_oTag;

		public frmTreeTag()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmTreeTag));
			this.label1 = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.txtValue = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtDefaultValue = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// txtValue
			// 
			resources.ApplyResources(this.txtValue, "txtValue");
			this.txtValue.Name = "txtValue";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// txtDefaultValue
			// 
			resources.ApplyResources(this.txtDefaultValue, "txtDefaultValue");
			this.txtDefaultValue.Name = "txtDefaultValue";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// frmTreeTag
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtDefaultValue);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.txtValue);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmTreeTag";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// The handler returns true when the tag clashes with an existing one; it must be attached
		/// before OK is pressed on a new tag, since OK calls it directly.
		/// </summary>
		public delegate bool IsDuplicateTagHandler(TreeTag tag);
		public event IsDuplicateTagHandler IsDuplicateTag;

		#region Member functions

		/// <summary>
		/// Must run before the form is used, because the OK handler writes into m_oTag.
		/// </summary>
		public void Initialize(bool isEdit, TreeTag oTag)
		{
			m_bIsEdit = isEdit;
			m_oTag = oTag;

			txtName.Text = m_oTag.Name;
			txtValue.Text = m_oTag.Value;
			txtDefaultValue.Text = m_oTag.DefaultValue;
			// In edit mode only Value stays editable.
			if (m_bIsEdit) 
			{
				txtName.ReadOnly = true;
				txtDefaultValue.ReadOnly = true;
			}
		}

		#endregion

		#region Properties

		public TreeTag ModifiedTag
		{
			get
			{
				return m_oTag;
			}
		}

		#endregion

		#region Event Handlers

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The tag is updated before the duplicate check so the handler sees the typed name; a
			// rejected tag keeps the typed values.
			m_oTag.Name = txtName.Text;
			m_oTag.Value = txtValue.Text;
			m_oTag.DefaultValue = txtDefaultValue.Text;

			if (!m_bIsEdit) 
			{
				if (!this.IsDuplicateTag(m_oTag)) 
				{
					this.DialogResult = DialogResult.OK;
				}
				else
				{
					// DialogResult is left unset here, so the dialog stays open for another name.
					MessageBox.Show(this, "This a duplicate Tag's name, please use other tag name!", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
			}
			else
			{
				this.DialogResult = DialogResult.OK;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		#endregion

        #region MemberFields


        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.TextBox txtValue;
        private System.Windows.Forms.TextBox txtDefaultValue;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        #endregion MemberFields
    }
}
