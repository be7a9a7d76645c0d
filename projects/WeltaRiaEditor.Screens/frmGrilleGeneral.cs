/*
 * Edits the grille question group and the two grille questions, Grille Type with ID 1 and Grille
 * Pattern with ID 2. The constructor builds the controls and then calls Initialize. Initialize
 * fills the stop-type lists first, so stored values can be selected in them, then loads the group
 * and the questions into the controls. Save builds fresh group and question objects from the
 * controls and writes each one through DataAccess. The extra-field buttons open a modal assignment
 * dialog, and their panels are hidden when the config turns the feature off.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using TormeVex;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.PKToolsDataAccess;

namespace WeltaRiaEditor
{
  public partial class frmGrilleGeneral : Form
  {

    /// <summary>
    /// Gives access to DataAccess and Config; every handler and loader uses it after construction.
    /// </summary>
    private EditorAppObject m_AO;

    public frmGrilleGeneral( EditorAppObject AO )
    {
      InitializeComponent();
      m_AO = AO;
      // Initialize reads and fills the controls, so it must run after InitializeComponent has
      // created them.
      Initialize();
    }

    private void Initialize()
    {
      // The stop types must be in the lists before the questions are read, or setting SelectedItem
      // below would find nothing to select.
      LoadStopTypes();
      if( m_AO != null ) DisplayBoneyard();

      // Load grille group
      m_AO.DataAccess.AddGrilleQuestionGroup();
      GrilleQuestionGroup Group = m_AO.DataAccess.GetGrilleQuestionGroup();
      txtGrillesGroupName.Text = Group.Name;
      // The box is checked only for Expanded; saving maps unchecked back to Collapsed.
      chkGrillesGroupDefaultExpanded.Checked = ( Group.CurrentState == ExpandedState.Expanded );
      chkGrillesGroupDefaultVisible.Checked = Group.Visible;

      // Load grille questions
      List<GrilleQuestionClass> Questions = m_AO.DataAccess.GetGrilleQuestion();
      // Any count other than two, including zero, calls DeleteAndAddGrilleQuestion and reads the
      // list again before the controls are filled.
      if( Questions.Count != 2 ) //Should be one for Grille Type, and one for Grille Pattern
      {
        m_AO.DataAccess.DeleteAndAddGrilleQuestion();
        Questions = m_AO.DataAccess.GetGrilleQuestion();
      }

      foreach( GrilleQuestionClass Question in Questions )
      {
        TextBox txtName = null;
        TextBox txtNoneSelectedValue = null;
        CheckBox chkDefaultVisible = null;
        ComboBox cboStopType = null;
        TextBox txtMarketingText = null;

        // An ID other than 1 or 2 leaves txtName null, so that question is skipped by the check
        // below.
        switch( Question.ID )
        {
          case 1: //Grille Type
            txtName = txtGrilleTypeName;
            txtNoneSelectedValue = txtGrilleTypeNoneSelectedValue;
            chkDefaultVisible = chkGrilleTypeDefaultVisible;
            cboStopType = cboGrilleTypeStopType;
            txtMarketingText = txtGrilleTypeMarketingText;
            break;
          case 2: //Grille Pattern
            txtName = txtGrillePatternName;
            txtNoneSelectedValue = txtGrillePatternNoneSelectedValue;
            chkDefaultVisible = chkGrillePatternDefaultVisible;
            cboStopType = cboGrillePatternStopType;
            txtMarketingText = txtGrillePatternMarketingText;
            break;
        }
        if( txtName != null )
        {
          txtName.Text = Question.DisplayName;
          txtNoneSelectedValue.Text = Question.NoneSelectedName;
          chkDefaultVisible.Checked = Question.DefaultVisible;
          // ComboBox finds the item by Equals, so a selection shows only if this new wrapper
          // compares equal to one of those added in LoadStopTypes.
          cboStopType.SelectedItem = new EnumUIWrapper<StopTypeEnum>( (StopTypeEnum)Convert.ToInt32( Question.UnansweredStopType ), Strings.ResourceManager );
          Object txt = Question.MarketingText;
          // A DBNull value becomes empty text.
          txtMarketingText.Text = txt == System.DBNull.Value ? string.Empty : txt.ToString();
        }
      }

      // Hiding each panel also hides the assign button inside it.
      if( !m_AO.Config.EnableExtraQuestionFields )
      {
        pnlGrilleTypeExtraFields.Visible = false;
        pnlGrillePatternExtraFields.Visible = false;
      }
    }

    private void LoadStopTypes()
    {
      cboGrilleTypeStopType.Items.Clear();
      cboGrillePatternStopType.Items.Clear();
      // Distinct drops enum members that share a numeric value, so each value is listed once; the
      // same wrapper instance goes into both lists.
      foreach( StopTypeEnum CurrentValue in Enum.GetValues( typeof( StopTypeEnum ) ).Cast<StopTypeEnum>().Distinct() )
      {
        EnumUIWrapper<StopTypeEnum> wrapper = new EnumUIWrapper<StopTypeEnum>( CurrentValue, Strings.ResourceManager );
        cboGrilleTypeStopType.Items.Add( wrapper );
        cboGrillePatternStopType.Items.Add( wrapper );
      }
    }

    /// <summary>
    /// Both panels are hidden unconditionally, and Save never reads the matching-level lists.
    /// </summary>
    private void DisplayBoneyard()
    {
      // Boneyard configurations are disabled
      pnlGrilleTypeBoneyard.Visible = false;
      pnlGrillePatternBoneyard.Visible = false;
    }

    private void btnCancel_Click( object sender, EventArgs e )
    {
      this.DialogResult = DialogResult.OK;
    }

    private void btnSave_Click( object sender, EventArgs e )
    {
      // The group is rebuilt from the three controls only; nothing loaded in Initialize is carried
      // over.
      GrilleQuestionGroup Group = new GrilleQuestionGroup();
      Group.Name = txtGrillesGroupName.Text;
      Group.CurrentState = chkGrillesGroupDefaultExpanded.Checked ? ExpandedState.Expanded : ExpandedState.Collapsed;
      Group.Visible = chkGrillesGroupDefaultVisible.Checked;

      m_AO.DataAccess.EditGrilleQuestionGroup( Group );

      // Each question is rebuilt with a fixed ID, so the edits target ID 1 and then ID 2.
      GrilleQuestionClass Question = objectGrilleQuestionForGrilleType();
      m_AO.DataAccess.EditGrilleQuestion( Question );

      Question = objectGrilleQuestionForGrillePattern();
      m_AO.DataAccess.EditGrilleQuestion( Question );

      this.DialogResult = DialogResult.OK;
    }

    private void btnGrilleTypeAssignExtraFields_Click( object sender, EventArgs e )
    {
      // Guid.Empty is passed with GrilleType; the dialog is modal and owned by this form.
      FormAssignExtraFields frmAssign = new FormAssignExtraFields( m_AO, Guid.Empty, QuestionExtraFieldType.GrilleType );
      frmAssign.ShowDialog( this );
    }

    private void btnGrillePatternAssignExtraFields_Click( object sender, EventArgs e )
    {
      FormAssignExtraFields frmAssign = new FormAssignExtraFields( m_AO, Guid.Empty, QuestionExtraFieldType.GrillePattern );
      frmAssign.ShowDialog( this );
    }

    // Returns an object of data for the Grille Type question, from the form's controls
    private GrilleQuestionClass objectGrilleQuestionForGrilleType()
    {
      // The double cast first takes the wrapper out of the selected item, then converts it to
      // StopTypeEnum.
      return new GrilleQuestionClass()
      {
        ID = 1,
        DisplayName = txtGrilleTypeName.Text,
        NoneSelectedName = txtGrilleTypeNoneSelectedValue.Text,
        DefaultVisible = chkGrilleTypeDefaultVisible.Checked,
        UnansweredStopType = (StopTypeEnum)(EnumUIWrapper<StopTypeEnum>)cboGrilleTypeStopType.SelectedItem,
        MarketingText = txtGrilleTypeMarketingText.Text
      };
    }

    // Returns an object of data for the Grille Pattern question, from the form's controls
    private GrilleQuestionClass objectGrilleQuestionForGrillePattern()
    {
      // This matches the Grille Type builder, but uses ID 2 and the pattern controls.
      return new GrilleQuestionClass()
      {
        ID = 2,
        DisplayName = txtGrillePatternName.Text,
        NoneSelectedName = txtGrillePatternNoneSelectedValue.Text,
        DefaultVisible = chkGrillePatternDefaultVisible.Checked,
        UnansweredStopType = (StopTypeEnum)(EnumUIWrapper<StopTypeEnum>)cboGrillePatternStopType.SelectedItem,
        MarketingText = txtGrillePatternMarketingText.Text
      };
    }
  }

}
