/*
 * Edits the action part of two entry door rule types in a WinForms rule builder. The host fills
 * AvailableEntryDoorGroupIDs with name/ID pairs and sets ShowEntryDoorGroups to pick which panel
 * the user sees. The combo box shows each pair by name and returns it by ID. LoadRuleDetails
 * copies a rule's EntryDoorRuleAction into the radio buttons or combo box, AreRuleDetailsValid
 * checks that a choice was made, and SaveDetailsToRule writes the choice back. All three branch on
 * the rule's RuleType. A change in the combo selection raises SelectedEntryDoorGroupChanged.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
  /// <summary>
  /// Action editor for entry door rules: it shows either the entry door group picker or the glass
  /// image location choice, switched by ShowEntryDoorGroups.
  /// </summary>
  public class EntryDoorActionControl : BaseControl
  {
    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.ComboBox cbxEntryDoorGroups;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.Panel panel2;
    private System.Windows.Forms.RadioButton radBehindSlab;
    private System.Windows.Forms.RadioButton radFrontOfSlab;
    private System.Windows.Forms.Label label2;

    /// <summary>
    /// Starts true, but the setter only calls the change handler on a real change, so panel
    /// visibility until the first change comes from the layout applied in InitializeComponent.
    /// </summary>
    public bool m_bShowEntryDoorGroups = true;
    /// <summary>
    /// Toggles which panel is visible. It only fires the change handler when the value actually
    /// changes.
    /// </summary>
    public bool ShowEntryDoorGroups
    {
      get => this.m_bShowEntryDoorGroups;
      set
      {
        if (this.m_bShowEntryDoorGroups != value)
        {
          this.m_bShowEntryDoorGroups = value;
          OnShowEntryDoorGroupsChanged();
        }
      }
    }

    public EntryDoorActionControl()
    {
      InitializeComponent();

      // With these members an entry such as ("Group A", 7) displays "Group A" and yields
      // SelectedValue 7, which SaveDetailsToRule unboxes as an int.
      this.cbxEntryDoorGroups.DisplayMember = "Key";
      this.cbxEntryDoorGroups.ValueMember = "Value";
      // The field initializer has already run, so the list exists here, and items the host adds
      // later through AvailableEntryDoorGroupIDs appear in the combo box through BindingList
      // change notifications.
      this.cbxEntryDoorGroups.DataSource = this.oAvailableEntryDoorGroupIDs;
    }

    public BindingList<KeyValuePair<string, int>> oAvailableEntryDoorGroupIDs = new BindingList<KeyValuePair<string, int>>();

    public BindingList<KeyValuePair<string, int>> AvailableEntryDoorGroupIDs { get => this.oAvailableEntryDoorGroupIDs; }

    public override RuleDetailControlTypes Type
    {
      get { return RuleDetailControlTypes.Action; }
    }

    public event EventHandler SelectedEntryDoorGroupChanged;

    /// <summary>
    /// The check depends on the rule type. Other rule types are always valid.
    /// </summary>
    public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
    {
      bool bResult = true;

      switch (SourceRuleDef.RuleType)
      {
        case SimpleRuleTypes.EntryDoorGlassImageLocation:
          {
            // Both radio buttons sit in the same panel, so at most one is checked, and neither is
            // checked until a load or a user click.
            if (!this.radFrontOfSlab.Checked && !this.radBehindSlab.Checked)
            {
              ValidationErrors.AddMessage("Need to select a glass image location.");
              bResult = false;
            }
            break;
          }
        case SimpleRuleTypes.SwitchEntryDoorGroup:
          {
            // SelectedValue is null while the list is empty or no item is selected.
            if (this.cbxEntryDoorGroups.SelectedValue == null)
            {
              ValidationErrors.AddMessage("Need to select an entry door group.");
              bResult = false;
            }
            break;
          }
      }
      return bResult;
    }

    public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
    {
      bool bResult = true;

      // Rule actions of another type are ignored and the load still reports success.
      EntryDoorRuleAction oEntryDoorRuleAction = SourceRuleDef.ActionInformation as EntryDoorRuleAction;
      if (oEntryDoorRuleAction != null)
      {
        switch (SourceRuleDef.RuleType)
        {
          case SimpleRuleTypes.EntryDoorGlassImageLocation:
            {
              // Any other GlassLocation value leaves both radio buttons as they were.
              switch (oEntryDoorRuleAction.GlassLocation)
              {
                case GlassImageLocation.BehindSlab:
                  {
                    this.radBehindSlab.Checked = true;
                    break;
                  }
                case GlassImageLocation.FrontOfSlab:
                  {
                    this.radFrontOfSlab.Checked = true;
                    break;
                  }
              }
              break;
            }
          case SimpleRuleTypes.SwitchEntryDoorGroup:
            {
              // Selection is by group ID (ValueMember). If the ID is not in the bound list, the
              // selection does not match any item.
              this.cbxEntryDoorGroups.SelectedValue = oEntryDoorRuleAction.TargetEntryDoorGroupID;
              break;
            }
        }
      }

      return bResult;
    }

    /// <summary>
    /// Assumes ActionInformation is an EntryDoorRuleAction for these rule types; otherwise the cast
    /// throws. When neither glass radio is checked, GlassLocation keeps its prior value.
    /// </summary>
    public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
    {
      bool bResult = true;

      switch (SourceRuleDef.RuleType)
      {
        case SimpleRuleTypes.EntryDoorGlassImageLocation:
          {
            if (this.radBehindSlab.Checked)
            {
              ((EntryDoorRuleAction)SourceRuleDef.ActionInformation).GlassLocation = GlassImageLocation.BehindSlab;
            }
            else if (this.radFrontOfSlab.Checked)
            {
              ((EntryDoorRuleAction)SourceRuleDef.ActionInformation).GlassLocation = GlassImageLocation.FrontOfSlab;
            }
            break;
          }
        case SimpleRuleTypes.SwitchEntryDoorGroup:
          {
            // Unlike the glass location case, a missing selection here fails the save and adds a
            // message.
            if (this.cbxEntryDoorGroups.SelectedValue != null)
            {
              ((EntryDoorRuleAction)SourceRuleDef.ActionInformation).TargetEntryDoorGroupID = (int)this.cbxEntryDoorGroups.SelectedValue;
            }
            else
            {
              bResult = false;
              SaveErrors.AddMessage("No entry door group was selected.");
            }
            break;
          }
      }

      return bResult;
    }

    /// <summary>
    /// Raises the event with empty EventArgs only when at least one handler is attached.
    /// </summary>
    protected virtual void OnSelectedEntryDoorGroupChanged()
    {
      if (SelectedEntryDoorGroupChanged != null)
      {
        SelectedEntryDoorGroupChanged(this, new EventArgs());
      }
    }

    /// <summary>
    /// Also runs when the selection changes from code, such as LoadRuleDetails setting
    /// SelectedValue, so listeners are told about loads as well as user picks.
    /// </summary>
    private void cbxEntryDoorGroups_SelectedIndexChanged(object sender, EventArgs e)
    {
      OnSelectedEntryDoorGroupChanged();
    }

    /// <summary>
    /// Exactly one of the two panels is visible at a time.
    /// </summary>
    protected virtual void OnShowEntryDoorGroupsChanged()
    {
      if (ShowEntryDoorGroups)
      {
        this.panel1.Visible = true;
        this.panel2.Visible = false;
      }
      else
      {
        this.panel1.Visible = false;
        this.panel2.Visible = true;
      }
    }

    protected override void Dispose(bool disposing)
    {
      // The container is disposed only on an explicit Dispose call, not from a finalizer, and only
      // when it is non-null.
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Builds both panels and their children, then ApplyResources loads each control's text,
    /// position and other localizable settings from the class resources. Layout is suspended around
    /// this so it runs once at the end.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EntryDoorActionControl));
      this.panel1 = new System.Windows.Forms.Panel();
      this.cbxEntryDoorGroups = new System.Windows.Forms.ComboBox();
      this.label1 = new System.Windows.Forms.Label();
      this.panel2 = new System.Windows.Forms.Panel();
      this.label2 = new System.Windows.Forms.Label();
      this.radBehindSlab = new System.Windows.Forms.RadioButton();
      this.radFrontOfSlab = new System.Windows.Forms.RadioButton();
      this.panel1.SuspendLayout();
      this.panel2.SuspendLayout();
      this.SuspendLayout();
      // 
      // panel1
      // 
      this.panel1.Controls.Add(this.cbxEntryDoorGroups);
      this.panel1.Controls.Add(this.label1);
      resources.ApplyResources(this.panel1, "panel1");
      this.panel1.Name = "panel1";
      // 
      // cbxEntryDoorGroups
      // 
      resources.ApplyResources(this.cbxEntryDoorGroups, "cbxEntryDoorGroups");
      this.cbxEntryDoorGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cbxEntryDoorGroups.FormattingEnabled = true;
      this.cbxEntryDoorGroups.Name = "cbxEntryDoorGroups";
      this.cbxEntryDoorGroups.SelectedIndexChanged += new System.EventHandler(this.cbxEntryDoorGroups_SelectedIndexChanged);
      // 
      // label1
      // 
      resources.ApplyResources(this.label1, "label1");
      this.label1.Name = "label1";
      // 
      // panel2
      // 
      resources.ApplyResources(this.panel2, "panel2");
      this.panel2.Controls.Add(this.label2);
      this.panel2.Controls.Add(this.radBehindSlab);
      this.panel2.Controls.Add(this.radFrontOfSlab);
      this.panel2.Name = "panel2";
      // 
      // label2
      // 
      resources.ApplyResources(this.label2, "label2");
      this.label2.Name = "label2";
      // 
      // radBehindSlab
      // 
      resources.ApplyResources(this.radBehindSlab, "radBehindSlab");
      this.radBehindSlab.Name = "radBehindSlab";
      this.radBehindSlab.TabStop = true;
      this.radBehindSlab.UseVisualStyleBackColor = true;
      // 
      // radFrontOfSlab
      // 
      resources.ApplyResources(this.radFrontOfSlab, "radFrontOfSlab");
      this.radFrontOfSlab.Name = "radFrontOfSlab";
      this.radFrontOfSlab.TabStop = true;
      this.radFrontOfSlab.UseVisualStyleBackColor = true;
      // 
      // EntryDoorActionControl
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.panel2);
      this.Controls.Add(this.panel1);
      this.Name = "EntryDoorActionControl";
      this.panel1.ResumeLayout(false);
      this.panel1.PerformLayout();
      this.panel2.ResumeLayout(false);
      this.panel2.PerformLayout();
      this.ResumeLayout(false);
      this.PerformLayout();
    }
  }
}
