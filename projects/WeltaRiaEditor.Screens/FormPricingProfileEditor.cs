/*
 * Edits the display name and backend name of one profile series or one profile category in a modal
 * dialog. The caller passes the item and its list to InitializeProfileSeries or
 * InitializeProfileCategory, and the flag that call sets decides which suffix goes on the backend
 * name and which list is searched for duplicates. The backend text box shows the name without its
 * suffix, and btnSave_Click adds the suffix back, validates, then writes both names into the
 * passed object before closing with OK. Nothing is written when the dialog is cancelled, left
 * unchanged, or fails validation.
 */
namespace WeltaRiaEditor
{
  using System;
  using System.Windows.Forms;

  /// <summary>
  /// Window to create or edit profile series and profile category
  /// </summary>
  public class FormPricingProfileEditor : System.Windows.Forms.Form
  {
    /// <summary>
    /// Suffixes kept on stored backend names but hidden from the user; the same suffix is stripped
    /// on load and appended on save so that a round trip returns the stored name.
    /// </summary>
    private const string PROFILE_CATEGORY_DISCOUNTCODE_NAME_SUFFIX = "_PC";
    private const string PROFILE_SERIES_DISCOUNTCODE_NAME_SUFFIX = "_PS";

    private bool m_bIsProfileCategory;
    private bool m_bIsProfileSeries;
    private ProfileCategoryList m_oProfileCategoryList;
    private ProfileSeriesList m_oProfileSeriesList;
    private ProfileSeries m_oProfileSeries;
    private ProfileCategory m_oProfileCategory;

    /// <summary>
    /// Names as loaded, suffix included, used to detect an unchanged save and to let an item keep
    /// its own backend name without failing the duplicate check. They stay null for an item whose
    /// backend name is empty.
    /// </summary>
    private string m_sOriginalBackendName;
    private string m_sOriginalDisplayName;

    private System.Windows.Forms.Label lblName;
    private System.Windows.Forms.TextBox txtDisplayName;
    private System.Windows.Forms.Button btnCancel;
    private System.Windows.Forms.Button btnSave;
    private System.Windows.Forms.TextBox txtBackendName;
    private System.Windows.Forms.Label lblBackendName;
    private System.Windows.Forms.ErrorProvider epPriceProfileFormError;

    #region Constructor

    /// <summary>
    /// Default constructor
    /// </summary>
    public FormPricingProfileEditor()
    {
      InitializeComponent();
    }

    #endregion Constructor

    #region Private Methods

    public void InitializeProfileSeries(ProfileSeriesList profileSeriesList, ProfileSeries profileSeries)
    {
      m_oProfileSeriesList = profileSeriesList;
      m_bIsProfileSeries = true;
      m_oProfileSeries = profileSeries;

      // An empty backend name marks a new item, so the text boxes stay blank. Otherwise the suffix
      // is cut from its last occurrence: "Steel_PS" shows as "Steel", and saving "Steel" rebuilds
      // "Steel_PS".
      if (!string.IsNullOrEmpty(profileSeries.BackendName))
      {
        m_sOriginalDisplayName = profileSeries.DisplayName;
        txtDisplayName.Text = m_sOriginalDisplayName;

        m_sOriginalBackendName = profileSeries.BackendName;
        if (m_sOriginalBackendName.EndsWith(PROFILE_SERIES_DISCOUNTCODE_NAME_SUFFIX))
          txtBackendName.Text = m_sOriginalBackendName.Remove(m_sOriginalBackendName.LastIndexOf(PROFILE_SERIES_DISCOUNTCODE_NAME_SUFFIX));
        else
          txtBackendName.Text = m_sOriginalBackendName;
      }
    }

    public void InitializeProfileCategory(ProfileCategoryList profileCategoryList, ProfileCategory profileCategory)
    {
      m_oProfileCategoryList = profileCategoryList;
      m_bIsProfileCategory = true;
      m_oProfileCategory = profileCategory;

      if (!string.IsNullOrEmpty(profileCategory.BackendName))
      {
        m_sOriginalDisplayName = profileCategory.DisplayName;
        txtDisplayName.Text = m_sOriginalDisplayName;

        m_sOriginalBackendName = profileCategory.BackendName;
        if (m_sOriginalBackendName.EndsWith(PROFILE_CATEGORY_DISCOUNTCODE_NAME_SUFFIX))
          txtBackendName.Text = m_sOriginalBackendName.Remove(m_sOriginalBackendName.LastIndexOf(PROFILE_CATEGORY_DISCOUNTCODE_NAME_SUFFIX));
        else
          txtBackendName.Text = m_sOriginalBackendName;
      }
    }

    #region Event Handler

    private void btnSave_Click(object sender, System.EventArgs e)
    {
      string sBackEndName = string.Empty;
      if (m_bIsProfileCategory)
        sBackEndName = txtBackendName.Text.Trim() + PROFILE_CATEGORY_DISCOUNTCODE_NAME_SUFFIX;
      else if (m_bIsProfileSeries)
        sBackEndName = txtBackendName.Text.Trim() + PROFILE_SERIES_DISCOUNTCODE_NAME_SUFFIX;

      // The backend name is compared with its suffix added, as stored. If neither name changed the
      // dialog closes as Cancel, so the caller sees no edit. For a new item the originals are
      // null, so this never matches.
      if (m_sOriginalDisplayName == txtDisplayName.Text.Trim() && m_sOriginalBackendName == sBackEndName)
      {
        DialogResult = DialogResult.Cancel;
        return;
      }

      // On failed validation DialogResult stays None, so the dialog stays open with the error icon
      // shown.
      if (!ValidateProfile())
        return;

      if (m_bIsProfileSeries)
      {
        m_oProfileSeries.DisplayName = txtDisplayName.Text.Trim();
        m_oProfileSeries.BackendName = txtBackendName.Text.Trim() + PROFILE_SERIES_DISCOUNTCODE_NAME_SUFFIX;
      }
      else if (m_bIsProfileCategory)
      {
        m_oProfileCategory.DisplayName = txtDisplayName.Text.Trim();
        m_oProfileCategory.BackendName = txtBackendName.Text.Trim() + PROFILE_CATEGORY_DISCOUNTCODE_NAME_SUFFIX;
      }

      // Setting DialogResult closes a modal form and reports OK to the caller.
      DialogResult = DialogResult.OK;
    }

    /// <summary>
    /// Offers the display name as backend name when the backend box is empty, cut to the box's
    /// MaxLength so it fits.
    /// </summary>
    private void txtDisplayName_Leave(object sender, System.EventArgs e)
    {
      if (string.IsNullOrEmpty(txtBackendName.Text.Trim()))
      {
        string sBackendName = txtDisplayName.Text.Trim();
        if (sBackendName.Length > txtBackendName.MaxLength)
          sBackendName = sBackendName.Substring(0, txtBackendName.MaxLength);
        txtBackendName.Text = sBackendName;
      }
    }

    #endregion Event Handler

    /// <summary>
    /// Validates the entered display and backend names
    /// </summary>
    private bool ValidateProfile()
    {
      epPriceProfileFormError.Clear();

      if (string.IsNullOrEmpty(txtDisplayName.Text.Trim()))
      {
        epPriceProfileFormError.SetError(txtDisplayName, Strings.ThisFieldIsRequired);
        return false;
      }

      // An empty backend name falls back to the display name, written into the box so the save
      // step uses it too.
      if (string.IsNullOrEmpty(txtBackendName.Text.Trim()))
        txtBackendName.Text = txtDisplayName.Text.Trim();

      string sBackEndName = string.Empty;
      if (m_bIsProfileCategory)
        sBackEndName = txtBackendName.Text.Trim() + PROFILE_CATEGORY_DISCOUNTCODE_NAME_SUFFIX;
      else if (m_bIsProfileSeries)
        sBackEndName = txtBackendName.Text.Trim() + PROFILE_SERIES_DISCOUNTCODE_NAME_SUFFIX;

      // A name equal to the original belongs to the item being edited and is not a duplicate; any
      // other name is rejected if the chosen list already finds it.
      if (!string.IsNullOrEmpty(sBackEndName))
      {
        if (sBackEndName != m_sOriginalBackendName)
        {
          if ((m_bIsProfileCategory && m_oProfileCategoryList.FindByBackendName(sBackEndName) != null) ||
            (m_bIsProfileSeries && m_oProfileSeriesList.FindByBackendName(sBackEndName) != null))
          {
            epPriceProfileFormError.SetError(txtBackendName, Strings.BackendNameAlreadyExist);
            return false;
          }
        }
      }

      return true;
    }
    #endregion Private Methods

    #region Windows Form Designer generated code

    /// <summary>
    /// Clean nay resources being used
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

    #region Component Designer generated code

    private System.ComponentModel.IContainer components;
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPricingProfileEditor));
      this.lblName = new System.Windows.Forms.Label();
      this.txtDisplayName = new System.Windows.Forms.TextBox();
      this.btnCancel = new System.Windows.Forms.Button();
      this.btnSave = new System.Windows.Forms.Button();
      this.txtBackendName = new System.Windows.Forms.TextBox();
      this.lblBackendName = new System.Windows.Forms.Label();
      this.epPriceProfileFormError = new System.Windows.Forms.ErrorProvider(this.components);
      ((System.ComponentModel.ISupportInitialize)(this.epPriceProfileFormError)).BeginInit();
      this.SuspendLayout();
      // 
      // lblName
      // 
      resources.ApplyResources(this.lblName, "lblName");
      this.lblName.Name = "lblName";
      // 
      // txtDisplayName
      // 
      resources.ApplyResources(this.txtDisplayName, "txtDisplayName");
      this.txtDisplayName.Name = "txtDisplayName";
      this.txtDisplayName.Leave += new System.EventHandler(this.txtDisplayName_Leave);
      // 
      // btnCancel
      // 
      resources.ApplyResources(this.btnCancel, "btnCancel");
      this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnCancel.Name = "btnCancel";
      // 
      // btnSave
      // 
      resources.ApplyResources(this.btnSave, "btnSave");
      this.btnSave.Name = "btnSave";
      this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
      // 
      // txtBackendName
      // 
      resources.ApplyResources(this.txtBackendName, "txtBackendName");
      this.txtBackendName.Name = "txtBackendName";
      // 
      // lblBackendName
      // 
      resources.ApplyResources(this.lblBackendName, "lblBackendName");
      this.lblBackendName.Name = "lblBackendName";
      // 
      // epPriceProfileFormError
      // 
      this.epPriceProfileFormError.ContainerControl = this;
      // 
      // FormPricingProfileEditor
      // 
      this.AcceptButton = this.btnSave;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.btnCancel;
      this.Controls.Add(this.txtBackendName);
      this.Controls.Add(this.lblBackendName);
      this.Controls.Add(this.btnCancel);
      this.Controls.Add(this.btnSave);
      this.Controls.Add(this.txtDisplayName);
      this.Controls.Add(this.lblName);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "FormPricingProfileEditor";
      this.ShowInTaskbar = false;
      ((System.ComponentModel.ISupportInitialize)(this.epPriceProfileFormError)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    }

    #endregion Component Designer generated code

    #endregion Windows Form Designer generated code
  }
}
