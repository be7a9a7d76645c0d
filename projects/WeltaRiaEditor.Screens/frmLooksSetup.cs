/*
 * Hosts three setup pages (ratio answers, base looks, looks) in one content panel and switches
 * between them with radio buttons. Each page is created once on first use and kept, so switching
 * swaps which instance sits in pnlContent and reloads it. A switch is refused while any page
 * reports unsaved changes, and closing the form asks whether to save them. The base-look and looks
 * buttons are enabled only when the data counts allow, and that check reruns whenever the ratio or
 * base-look page reports a count change.
 */
namespace WeltaRiaEditor
{
  using System;
  using System.Drawing;
  using System.Windows.Forms;

  /// <summary>
  /// Summary description for frmLooksSetup.
  /// </summary>
  public class frmLooksSetup : System.Windows.Forms.Form
  {
    #region Private member Variables
    private EditorAppObject m_AO;
    /// <summary>
    /// Page found with unsaved changes by the last save check; shared between BeforeClosingForm and
    /// ShowNeedToSaveMessage.
    /// </summary>
    private UCLookSetupBase m_oUCLookSetupBase;
    private UCBaseLooks m_frmBaseLooks;
    private UCLooks m_frmLooks;
    private UCRatioAnswers m_frmRatio;
    /// <summary>
    /// Radio button of the page currently shown, used to restore the selection when a switch is
    /// refused.
    /// </summary>
    private System.Windows.Forms.RadioButton m_radSelectedRadioButton;
    private System.Windows.Forms.RadioButton radioRatioAnswers;
    private System.Windows.Forms.RadioButton radioBaseLook;
    private System.Windows.Forms.RadioButton radioLooks;
    private System.Windows.Forms.Panel pnlBottom;
    private System.Windows.Forms.Button butClose;
    private System.Windows.Forms.Panel pnlContent;
    #endregion
    #region Constructors
    public frmLooksSetup(EditorAppObject AO)
    {
      m_AO = AO;
      if (m_AO != null && m_AO.AppIcon != null)
        this.Icon = m_AO.AppIcon;

      // The ratio page is shown first, matching the radio button checked at design time.
      InitializeComponent();
      LoadRatio();

    }

    #endregion

    #region Event Handlers

    private void frmLooksSetup_Load(object sender, System.EventArgs e)
    {
      InitControls();
      m_radSelectedRadioButton = this.radioRatioAnswers;
    }

    #endregion


    #region Private Functions

    private void InitControls()
    {
      // The base-look button is enabled only when a ratio exists, and the looks button only when
      // both a ratio and a base look exist; with zero ratios both are disabled whatever the
      // base-look count.
      if (m_AO.DataAccess.GetRatioCount().Equals(0))
      {
        radioBaseLook.Enabled = false;
        radioLooks.Enabled = false;
      }
      else
      {
        radioBaseLook.Enabled = true;
        if (m_AO.DataAccess.GetBaseLooksCount().Equals(0))
        {
          radioLooks.Enabled = false;
        }
        else
        {
          radioLooks.Enabled = true;
        }
      }
    }

    /// <summary>
    /// Returns whether closing may continue. Only the first page with unsaved changes, in the order
    /// base looks, looks, ratio, is offered for saving: Yes keeps the result of its ForceSave, No
    /// closes without saving, Cancel keeps the form open.
    /// </summary>
    private bool BeforeClosingForm()
    {
      bool bIsOK = true;

      // Check need to save or not
      bool bNeedSave = false;
      if (m_frmBaseLooks != null && m_frmBaseLooks.IsNeedToSave)
      {
        bNeedSave = true;
        m_oUCLookSetupBase = m_frmBaseLooks;
      }
      else if (m_frmLooks != null && m_frmLooks.IsNeedToSave)
      {
        bNeedSave = true;
        m_oUCLookSetupBase = m_frmLooks;
      }
      else if (m_frmRatio != null && m_frmRatio.IsNeedToSave)
      {
        bNeedSave = true;
        m_oUCLookSetupBase = m_frmRatio;
      }

      if (bNeedSave)
      {
        DialogResult dResult = MessageBox.Show("Do you want to save your changes?", "Information", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation);

        if (DialogResult.Yes == dResult)
        {
          if (m_oUCLookSetupBase != null)
          {
            bIsOK = m_oUCLookSetupBase.ForceSave();
          }
        }
        else if (DialogResult.No == dResult)
        {
          bIsOK = true;
        }
        else if (DialogResult.Cancel == dResult)
        {
          bIsOK = false;
        }
      }

      return bIsOK;
    }

    /// <summary>
    /// Shows the looks page unless it is already the panel's content. Controls.Clear only removes
    /// the previous page, which stays alive in its field. Checking radioLooks raises its
    /// CheckedChanged only if it was not already checked, and the already-shown check makes such a
    /// repeat call return at once.
    /// </summary>
    private void LoadLooks(int NeedToCheckedLookID)
    {
      if (m_frmLooks == null)
      {
        m_frmLooks = new UCLooks(m_AO);
      }

      if (pnlContent.Controls.Count.Equals(0) ||
        (pnlContent.Controls.Count > 0 && pnlContent.Controls[0] != m_frmLooks))
      {
        pnlContent.Controls.Clear();
        m_frmLooks.NeedToCheckedLookID = NeedToCheckedLookID;
        pnlContent.Controls.Add(m_frmLooks);
        m_frmLooks.ReLoad();
        radioLooks.Checked = true;
      }
    }

    private void LoadBaseLooks(int NeedToCheckedID)
    {
      if (m_frmBaseLooks == null)
      {
        m_frmBaseLooks = new UCBaseLooks(m_AO);
        // The count-changed event reruns InitControls so the radio buttons follow edits made on
        // this page.
        m_frmBaseLooks.OnBaseLookCountChanged += new UCBaseLooks.BaseLookdCountChangedEventHandler(InitControls);
      }

      if (pnlContent.Controls.Count.Equals(0) ||
        (pnlContent.Controls.Count > 0 && pnlContent.Controls[0] != m_frmBaseLooks))
      {
        pnlContent.Controls.Clear();
        m_frmBaseLooks.NeedToCheckedID = NeedToCheckedID;
        pnlContent.Controls.Add(m_frmBaseLooks);
        m_frmBaseLooks.ReLoad();
        radioBaseLook.Checked = true;
      }
    }

    private void LoadRatio()
    {
      if (m_frmRatio == null)
      {
        m_frmRatio = new UCRatioAnswers(m_AO);
        m_frmRatio.OnRatioCountChanged += new UCRatioAnswers.RatioCountChangedEventHandler(InitControls);
      }

      if (pnlContent.Controls.Count.Equals(0) ||
        (pnlContent.Controls.Count > 0 && pnlContent.Controls[0] != m_frmRatio))
      {
        pnlContent.Controls.Clear();
        pnlContent.Controls.Add(m_frmRatio);
        m_frmRatio.ReLoad();
        radioRatioAnswers.Checked = true;
      }
    }

    /// <summary>
    /// Returns true and shows the page's ErrorMessage when any page has unsaved changes, in which
    /// case the caller keeps the current page.
    /// </summary>
    private bool ShowNeedToSaveMessage()
    {
      bool bIsNeedToShowMessage = false;
      bool bNeedSave = false;
      if (m_frmBaseLooks != null && m_frmBaseLooks.IsNeedToSave)
      {
        m_oUCLookSetupBase = m_frmBaseLooks;
        bNeedSave = true;
      }
      else if (m_frmLooks != null && m_frmLooks.IsNeedToSave)
      {
        m_oUCLookSetupBase = m_frmLooks;
        bNeedSave = true;
      }
      else if (m_frmRatio != null && m_frmRatio.IsNeedToSave)
      {
        m_oUCLookSetupBase = m_frmRatio;
        bNeedSave = true;
      }

      if (bNeedSave)
      {
        MessageBox.Show(m_oUCLookSetupBase.ErrorMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        bIsNeedToShowMessage = true;
      }

      return bIsNeedToShowMessage;
    }
    #endregion

    #region Event Handlers
    private void butClose_Click(object sender, System.EventArgs e)
    {
      Close();
    }

    /// <summary>
    /// A false result from BeforeClosingForm cancels the close, whether it came from the close
    /// button or the window frame.
    /// </summary>
    private void frmLooksSetup_FormClosing(object sender, FormClosingEventArgs e)
    {
      if (BeforeClosingForm())
      {
        e.Cancel = false;
      }
      else
      {
        e.Cancel = true;
      }
    }
    #endregion

    #region Check Changed Events
    /// <summary>
    /// CheckedChanged fires both for the button losing the check and for the one gaining it, so
    /// only the gaining one acts. A refused switch re-checks the previous button with the handlers
    /// detached, so the revert does not run this logic again.
    /// </summary>
    private void radioRatioAnswers_CheckedChanged(object sender, System.EventArgs e)
    {
      if (radioRatioAnswers.Checked)
      {
        if (ShowNeedToSaveMessage())
        {
          UnAssociateRadioButtonEvent();
          m_radSelectedRadioButton.Checked = true;
          AssociateRadioButtonEvent();
        }
        else
        {
          LoadRatio();
          m_radSelectedRadioButton = radioRatioAnswers;
        }
      }
    }

    private void radioBaseLook_CheckedChanged(object sender, System.EventArgs e)
    {
      if (radioBaseLook.Checked)
      {
        if (ShowNeedToSaveMessage())
        {
          UnAssociateRadioButtonEvent();
          m_radSelectedRadioButton.Checked = true;
          AssociateRadioButtonEvent();
        }
        else
        {
          LoadBaseLooks(-1);
          m_radSelectedRadioButton = radioBaseLook;
        }
      }
    }

    private void radioLooks_CheckedChanged(object sender, System.EventArgs e)
    {
      if (radioLooks.Checked)
      {
        if (ShowNeedToSaveMessage())
        {
          UnAssociateRadioButtonEvent();
          m_radSelectedRadioButton.Checked = true;
          AssociateRadioButtonEvent();
        }
        else
        {
          LoadLooks(-1);
          m_radSelectedRadioButton = radioLooks;
        }
      }
    }

    private void UnAssociateRadioButtonEvent()
    {
      radioRatioAnswers.CheckedChanged -= new System.EventHandler(this.radioRatioAnswers_CheckedChanged);
      radioBaseLook.CheckedChanged -= new System.EventHandler(this.radioBaseLook_CheckedChanged);
      radioLooks.CheckedChanged -= new System.EventHandler(this.radioLooks_CheckedChanged);
    }

    private void AssociateRadioButtonEvent()
    {
      radioRatioAnswers.CheckedChanged += new System.EventHandler(this.radioRatioAnswers_CheckedChanged);
      radioBaseLook.CheckedChanged += new System.EventHandler(this.radioBaseLook_CheckedChanged);
      radioLooks.CheckedChanged += new System.EventHandler(this.radioLooks_CheckedChanged);
    }
    #endregion

    #region Windows Form Designer generated code
    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      // The pages are disposed here because a page removed from pnlContent is no longer in the
      // form's control tree and would not be disposed with it.
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
        if (m_frmRatio != null)
        {
          m_frmRatio.Dispose();
        }
        if (m_frmBaseLooks != null)
        {
          m_frmBaseLooks.Dispose();
        }
        if (m_frmLooks != null)
        {
          m_frmLooks.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>

    private System.ComponentModel.IContainer components;
    /// <summary>
    /// radioRatioAnswers is checked before its CheckedChanged handler is attached, so building the
    /// form raises no switch.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLooksSetup));
      this.pnlBottom = new System.Windows.Forms.Panel();
      this.butClose = new System.Windows.Forms.Button();
      this.pnlContent = new System.Windows.Forms.Panel();
      this.radioRatioAnswers = new System.Windows.Forms.RadioButton();
      this.radioBaseLook = new System.Windows.Forms.RadioButton();
      this.radioLooks = new System.Windows.Forms.RadioButton();
      this.pnlBottom.SuspendLayout();
      this.SuspendLayout();
      // 
      // pnlBottom
      // 
      this.pnlBottom.Controls.Add(this.butClose);
      resources.ApplyResources(this.pnlBottom, "pnlBottom");
      this.pnlBottom.Name = "pnlBottom";
      // 
      // butClose
      // 
      resources.ApplyResources(this.butClose, "butClose");
      this.butClose.Name = "butClose";
      this.butClose.Click += new System.EventHandler(this.butClose_Click);
      // 
      // pnlContent
      // 
      resources.ApplyResources(this.pnlContent, "pnlContent");
      this.pnlContent.Name = "pnlContent";
      // 
      // radioRatioAnswers
      // 
      resources.ApplyResources(this.radioRatioAnswers, "radioRatioAnswers");
      this.radioRatioAnswers.Checked = true;
      this.radioRatioAnswers.Name = "radioRatioAnswers";
      this.radioRatioAnswers.TabStop = true;
      this.radioRatioAnswers.UseVisualStyleBackColor = true;
      this.radioRatioAnswers.CheckedChanged += new System.EventHandler(this.radioRatioAnswers_CheckedChanged);
      // 
      // radioBaseLook
      // 
      resources.ApplyResources(this.radioBaseLook, "radioBaseLook");
      this.radioBaseLook.Name = "radioBaseLook";
      this.radioBaseLook.TabStop = true;
      this.radioBaseLook.UseVisualStyleBackColor = true;
      this.radioBaseLook.CheckedChanged += new System.EventHandler(this.radioBaseLook_CheckedChanged);
      // 
      // radioLooks
      // 
      resources.ApplyResources(this.radioLooks, "radioLooks");
      this.radioLooks.Name = "radioLooks";
      this.radioLooks.TabStop = true;
      this.radioLooks.UseVisualStyleBackColor = true;
      this.radioLooks.CheckedChanged += new System.EventHandler(this.radioLooks_CheckedChanged);
      // 
      // frmLooksSetup
      // 
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.radioLooks);
      this.Controls.Add(this.radioBaseLook);
      this.Controls.Add(this.radioRatioAnswers);
      this.Controls.Add(this.pnlContent);
      this.Controls.Add(this.pnlBottom);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
      this.MaximizeBox = false;
      this.Name = "frmLooksSetup";
      this.ShowInTaskbar = false;
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmLooksSetup_FormClosing);
      this.Load += new System.EventHandler(this.frmLooksSetup_Load);
      this.pnlBottom.ResumeLayout(false);
      this.ResumeLayout(false);

    }
    #endregion
  }
}
