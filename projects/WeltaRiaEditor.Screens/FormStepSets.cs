namespace WeltaRiaEditor
{
  using System;
  using System.Windows.Forms;
  using System.Drawing;

  /// <summary>
  /// Dialog to enter the name of a step set.
  /// </summary>
  public class FormStepSets : System.Windows.Forms.Form
  {
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Label labelName;
    private System.Windows.Forms.TextBox textBoxName;
    private System.Windows.Forms.Button buttonAccept;
    private System.Windows.Forms.Button buttonCancel;



    /// <summary>
    /// FormTitle replaces the title that the resources apply.
    /// </summary>
    public FormStepSets(string name, Icon appIcon, string FormTitle)
    {
      InitializeComponent();

      // A null name shows as an empty box, because TextBox turns null into an empty string.
      textBoxName.Text = name;
      this.Text = FormTitle;
      // Without an icon, the form keeps the one from its resources.
      if (appIcon != null)
        Icon = appIcon;
    }

    /// <summary>
    /// Access the display name choosen by the user. Can return blank if operation aborted.
    /// </summary>
    public string DisplayName
    {
      get
      {
        return textBoxName.Text; // The caller is responsible to check for blank.
      }
    }

    private void buttonAccept_Click(object sender, System.EventArgs e)
    {
      // A name made only of spaces counts as blank, the same as an empty one.
      if (!String.IsNullOrWhiteSpace(textBoxName.Text))
      {
        this.DialogResult = DialogResult.OK; // Just close the dialog.
        this.Close();
      }
      else
        MessageBox.Show("Please enter a name.");
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormStepSets));
      this.labelName = new System.Windows.Forms.Label();
      this.textBoxName = new System.Windows.Forms.TextBox();
      this.buttonAccept = new System.Windows.Forms.Button();
      this.buttonCancel = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // labelName
      // 
      resources.ApplyResources(this.labelName, "labelName");
      this.labelName.Name = "labelName";
      // 
      // textBoxName
      // 
      resources.ApplyResources(this.textBoxName, "textBoxName");
      this.textBoxName.Name = "textBoxName";
      // 
      // buttonAccept
      // 
      resources.ApplyResources(this.buttonAccept, "buttonAccept");
      this.buttonAccept.DialogResult = System.Windows.Forms.DialogResult.None;
      this.buttonAccept.Name = "buttonAccept";
      this.buttonAccept.UseVisualStyleBackColor = true;
      this.buttonAccept.Click += new System.EventHandler(this.buttonAccept_Click);
      // 
      // buttonCancel
      // 
      resources.ApplyResources(this.buttonCancel, "buttonCancel");
      this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.buttonCancel.Name = "buttonCancel";
      this.buttonCancel.UseVisualStyleBackColor = true;
      // 
      // FormStepSets
      // 
      this.AcceptButton = this.buttonAccept;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.buttonCancel;
      this.Controls.Add(this.buttonCancel);
      this.Controls.Add(this.buttonAccept);
      this.Controls.Add(this.textBoxName);
      this.Controls.Add(this.labelName);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.Name = "FormStepSets";
      this.ResumeLayout(false);
      this.PerformLayout();

    }

    #endregion
  }
}
