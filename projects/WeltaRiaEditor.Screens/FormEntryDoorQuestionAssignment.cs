/*
 * Lets a user assign binary and combo window questions, picked from a tree grouped by question
 * group, to entry door categories in a grid, with an optional main glass flag and a definition
 * order for each. On load, and whenever the group combo moves to a different group, the tree is
 * rebuilt, the current group's assignments are fetched into m_oList and the grid is refilled from
 * that list. Adding and removing rows changes m_oList and the grid together and marks the form
 * dirty. Values edited in the grid are copied into the list items only by ValidForSave, which runs
 * before every save. Closing the form or switching group while dirty offers to save, and test-only
 * mode turns editing off.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.Errorhandler;
using System.Linq;
using TormeVex;
using TenTec.Windows.iGridLib;
using System.Text;

namespace WeltaRiaEditor
{
  /// <summary>
  /// Class to assign questions to entry door question categories
  /// </summary>
  public partial class FormEntryDoorQuestionAssignment : Form
  {
    
    #region private variables

    /// <summary>
    /// Keys for looking up grid columns and cells by name rather than by index; SetupGrid gives
    /// them to the four columns in this order.
    /// </summary>
    private const string COLKEY_QUESTION = "qt";
    private const string COLKEY_CATEGORY = "ct";
    private const string COLKEY_MAINGLASSQUESTION = "mg";
    private const string COLKEY_DEFINORDER = "or";

    /// <summary>
    /// Set when a row is added or removed; cleared after a successful save or after a group switch
    /// reloads the data. FormClosing and the group combo handler read it to decide whether to offer
    /// a save.
    /// </summary>
    private bool m_bDirty;

    private EditorAppObject m_AO;

    /// <summary>
    /// Assignments for the current group. Each grid row points to its item through the question ID
    /// held in the row's Tag.
    /// </summary>
    private EntryDoorQuestionAssignmentList m_oList;

    /// <summary>
    /// Question ID to backend name, used as the question column text. AddRow reads it with the
    /// indexer, so every assignment shown must belong to a question that PopulateTreeView loaded.
    /// </summary>
    private Dictionary<Guid, string> m_dicQuestions;
    /// <summary>
    /// Position of each question in tree order across all groups, counting from 0; ValidForSave
    /// copies it into FilterOrder. For example, group A with two qualifying questions and group B
    /// with one gives 0, 1 and 2.
    /// </summary>
    private Dictionary<Guid, int> m_dicQuestionFilterOrder;

    /// <summary>
    /// Background colours used to mark cells; ValidForSave first resets cells in either colour, so
    /// marks from an earlier check do not carry over.
    /// </summary>
    private Color m_BCError;
    private Color m_BCWarning;

    /// <summary>
    /// True until the first row is added; AddRow then sizes the category column once and clears it.
    /// </summary>
    private bool m_bResizeCatCol;

    private EntryDoorGroupList m_oEDSGroupList;
    private bool m_bUseGroups;
    private EntryDoorGroup m_entryDoorGroup;

    #endregion

    #region properties

    /// <summary>
    /// Group ID used for loading and saving; 0 while no group is selected. m_entryDoorGroup is only
    /// assigned when groups are in use, so without groups this is always 0.
    /// </summary>
    private int CurrentGroupId => m_entryDoorGroup == null ? 0 : m_entryDoorGroup.ID;

    #endregion

    #region event methods

    private void FormEntryDoorQuestionAssignment_FormClosing(object sender, FormClosingEventArgs e)
    {
      // Only a user close or an unspecified close triggers the prompt; for any other close reason
      // the form closes without asking. Cancel, or a save that fails, keeps the form open.
      if ((e.CloseReason == CloseReason.UserClosing) || (e.CloseReason == CloseReason.None))
      {
        if (m_bDirty)
        {
          if (PromptToSave() == DialogResult.Cancel) e.Cancel = true;
        }
      }
    }

    private void FormEntryDoorQuestionAssignment_Load(object sender, EventArgs e)
    {
      Cursor.Current = Cursors.WaitCursor;
      // The tree must be filled before the grid, because AddRow takes question names from the
      // dictionary that PopulateTreeView builds.
      PopulateTreeView();
      m_oList = m_AO.DataAccess.GetEntryDoorQuestionAssignments(CurrentGroupId);
      PopulateDataGridView();
      Cursor.Current = Cursors.Default;
    }

    private void btnSave_Click(object sender, EventArgs e)
    {
      TrySave();
    }

    private void btnRight_Click(object sender, EventArgs e)
    {
      AddQuestionFromQuestionTree();
    }

    private void btnLeft_Click(object sender, EventArgs e)
    {
      // Uses the row of the first selected cell, falling back to a whole selected row (see
      // iGrid1_RowHdrClick); -1 means nothing is selected and nothing is removed.
      int iRow = -1;
      if ((iGrid1.SelectedCells != null) && (iGrid1.SelectedCells.Count > 0))
        iRow = iGrid1.SelectedCells[0].RowIndex;
      else if ((iGrid1.SelectedRows != null) && (iGrid1.SelectedRows.Count > 0))
        iRow = iGrid1.SelectedRows[0].Index;

      if (!iRow.Equals(-1))
      {
        // The Tag set by AddRow; removing the list item by this ID keeps the list and the grid in
        // step.
        Guid questionID = (Guid)iGrid1.Rows[iRow].Tag;
        m_bDirty = true;
        m_oList.RemoveByQuestion(questionID);
        iGrid1.Rows.RemoveAt(iRow);
      }
    }

    private void iGrid1_AfterCommitEdit(object sender, iGAfterCommitEditEventArgs e)
    {
      iGCell editCell = iGrid1.Cells[e.RowIndex, e.ColIndex];
      // Only category edits matter here: AdvanceKickPlate turns the main glass cell into a
      // checkbox, and any other category clears its value and greys it. ValidForSave then reads
      // that empty value as false.
      if (iGrid1.Cols[e.ColIndex].Key == COLKEY_CATEGORY)
      {
        if (editCell.Value != null)
        {
          iGCell cell = iGrid1.Cells[editCell.RowIndex, COLKEY_MAINGLASSQUESTION];
          if ((EntryDoorQuestionCategories)editCell.Value == EntryDoorQuestionCategories.AdvanceKickPlate)
          {
            cell.ReadOnly = iGBool.NotSet;
            cell.Type = iGCellType.Check;
            // Restores the row colour in place of the grey used for a disabled cell.
            cell.Style.BackColor = iGrid1.Rows[editCell.RowIndex].CellStyle.BackColor;
            cell.Style.ImageAlign = iGContentAlignment.MiddleCenter;
          }
          else
          {
            cell.Value = null;
            cell.ReadOnly = iGBool.NotSet;
            cell.Style.BackColor = Color.LightGray;
            cell.Type = iGCellType.NotSet;
          }
        }
      }
    }

    private void iGrid1_CurCellChanged(object sender, EventArgs e)
    {
      if (iGrid1.CurCell != null)
        iGridHelper.ClearGridSelections(iGrid1, true, false);
    }

    private void iGrid1_RowHdrClick(object sender, iGRowHdrClickEventArgs e)
    {
      iGridHelper.ClearGridSelections(iGrid1, true, true);
      // Selects the clicked row as a whole, so btnLeft_Click can find it through SelectedRows.
      iGrid1.Rows[e.RowIndex].Selected = true;
    }

    private void trvQuestions_DoubleClick(object sender, EventArgs e)
    {
      AddQuestionFromQuestionTree();
    }

    #endregion

    #region methods

    /// <summary>
    /// InitializeComponent must create the controls before Initialize configures them; the test
    /// mode check runs last so that it disables controls that are already set up.
    /// </summary>
    public FormEntryDoorQuestionAssignment()
    {
      InitializeComponent();

      Initialize();
      InitializeForTestMode();
    }

    private void Initialize()
    {
      m_AO = EditorAppObject.Instance();

      m_bDirty = false;

      m_BCError = iGridHelper.InvalidCellBackColor;
      m_BCWarning = iGridHelper.WarningCellBackColor;
      m_bResizeCatCol = true;

      //set icon
      this.Icon = m_AO.AppIcon;

      // Decides whether the group panel is shown and the group combo is bound to the group list.
      m_bUseGroups = m_AO.DataAccess.UseEntryDoorGroups();

      SetupGrid();

      if (m_bUseGroups)
      {
        m_oEDSGroupList = m_AO.DataAccess.GetEntryDoorGroups();
        this.pnlGroups.Visible = true;

        cboFilterLevel.DisplayMember = "Name";
        cboFilterLevel.ValueMember = "ID";
        cboFilterLevel.DataSource = m_oEDSGroupList;
      }
    }

    /// <summary>
    /// Appends a grid row for one assignment. The main glass cell becomes a checkbox only for
    /// AdvanceKickPlate; otherwise it is greyed. The definition order is shown only when it is
    /// positive, so an order of 0 leaves an empty cell, which ValidForSave reports as an error.
    /// </summary>
    private void AddRow(EntryDoorQuestionAssignment item)
    {
      iGRow row = iGrid1.Rows.Add();
      row.Tag = item.QuestionID;
      row.Cells[COLKEY_QUESTION].Value = m_dicQuestions[item.QuestionID];
      row.Cells[COLKEY_CATEGORY].Value = item.Category;

      if (item.Category == EntryDoorQuestionCategories.AdvanceKickPlate)
      {
        row.Cells[COLKEY_MAINGLASSQUESTION].Type = iGCellType.Check;
        row.Cells[COLKEY_MAINGLASSQUESTION].Value = item.MainGlassQuestion;
        row.Cells[COLKEY_MAINGLASSQUESTION].Style.ImageAlign = iGContentAlignment.MiddleCenter;
      }
      else
      {
        row.Cells[COLKEY_MAINGLASSQUESTION].Style = new iGCellStyle();
        row.Cells[COLKEY_MAINGLASSQUESTION].Style.BackColor = Color.LightGray;
        row.Cells[COLKEY_MAINGLASSQUESTION].ReadOnly = iGBool.NotSet;
      }

      if (item.DefinitionOrder > 0) row.Cells[COLKEY_DEFINORDER].Value = item.DefinitionOrder;
      // After the first row, the category column is sized to its content, with the main glass
      // column's width as its minimum; because the flag is only set in Initialize, this happens
      // once per form.
      if (m_bResizeCatCol)
      {
        this.iGrid1.Cols[COLKEY_CATEGORY].AutoWidth();
        this.iGrid1.Cols[COLKEY_CATEGORY].MinWidth = this.iGrid1.Cols[COLKEY_MAINGLASSQUESTION].Width;
        this.m_bResizeCatCol = false;
      }
    }

    /// <summary>
    /// Clears the grid and builds its four columns in a fixed order. Each column is first sized to
    /// its header, and that width becomes its minimum. The category cells use a dropdown listing
    /// every enum value under its localized name, and the category and order columns get value
    /// types, so committed values arrive as enum and int, which the event handlers and ValidForSave
    /// cast directly.
    /// </summary>
    private void SetupGrid()
    {
      //set up the look of the grid
      this.iGrid1.Header.SeparatingLine.Width = 2;
      this.iGrid1.Header.VGridLinesStyle.Width = 1;
      this.iGrid1.Header.HGridLinesStyle.Width = 1;
      this.iGrid1.Header.DrawSystem = false;
      this.iGrid1.RowHeader.Visible = true;
      this.iGrid1.DefaultCol.AllowGrouping = false;
      this.iGrid1.DefaultCol.AllowMoving = true;
      this.iGrid1.DefaultCol.AllowSizing = true;
      this.iGrid1.DefaultCol.ColHdrStyle.TextAlign = iGContentAlignment.MiddleLeft;
      this.iGrid1.DefaultCol.CellStyle.ImageAlign = iGContentAlignment.MiddleCenter;
      this.iGrid1.DefaultCol.CellStyle.SingleClickEdit = iGBool.True;
      this.iGrid1.DefaultCol.CellStyle.EmptyStringAs = iGEmptyStringAs.Null;
      this.iGrid1.DefaultCol.SortType = iGSortType.ByValue;

      this.iGrid1.Rows.Clear();
      this.iGrid1.Cols.Clear();
      int column = 0;

      // Create a dropdown for the category column
      iGDropDownList categoryDropdown = new iGDropDownList();
      categoryDropdown.Items.AddRange(Enum.GetValues(typeof(EntryDoorQuestionCategories))
        .OfType<EntryDoorQuestionCategories>()
        .Select(category =>  new iGDropDownListItem(category, EnumUIStaticLibrary.GetLocalizedName(category, Strings.ResourceManager)))
        .ToArray());
      
      // Create the columns
      this.iGrid1.Cols.AddRange(4);
      this.iGrid1.Cols[column].Key = COLKEY_QUESTION;
      this.iGrid1.Cols[column].CellStyle.ReadOnly = iGBool.NotSet;
      this.iGrid1.Header.Cells[0, column].Value = Strings.EdsQuestionAssignmentQuestionColumnName;
      this.iGrid1.Cols[column].AutoWidth();
      this.iGrid1.Cols[column].MinWidth = this.iGrid1.Cols[column].Width;
      column += 1;

      this.iGrid1.Cols[column].CellStyle.DropDownControl = categoryDropdown;
      this.iGrid1.Cols[column].Key = COLKEY_CATEGORY;
      this.iGrid1.Header.Cells[0, column].Value = Strings.EdsQuestionAssignmentCategoryColumnName;
      this.iGrid1.Cols[column].AutoWidth();
      this.iGrid1.Cols[column].MinWidth = this.iGrid1.Cols[column].Width;
      this.iGrid1.Cols[column].CellStyle.ValueType = typeof(EntryDoorQuestionCategories);
      column += 1;

      this.iGrid1.Cols[column].Key = COLKEY_MAINGLASSQUESTION;
      this.iGrid1.Header.Cells[0, column].Value = Strings.EdsQuestionAssignmentMainGlassColumnName;
      this.iGrid1.Cols[column].AutoWidth();
      this.iGrid1.Cols[column].MinWidth = this.iGrid1.Cols[column].Width;
      column += 1;

      this.iGrid1.Cols[column].Key = COLKEY_DEFINORDER;
      this.iGrid1.Cols[column].CellStyle.ValueType = typeof(int);
      this.iGrid1.Header.Cells[0, column].Value = Strings.EdsQuestionAssignmentDefinitionOrderColumnName;
      this.iGrid1.Cols[column].AutoWidth();
      this.iGrid1.Cols[column].MinWidth = this.iGrid1.Cols[column].Width;
      column += 1;
    }

    /// <summary>
    /// Rebuilds the tree from the window question groups, keeping only binary and combo questions
    /// and leaving out groups that have none. Question nodes carry the question ID in Tag, which
    /// AddQuestionFromQuestionTree reads; group nodes have no Tag, so selecting one adds nothing.
    /// Dictionary.Add requires each question ID to occur only once across all groups.
    /// </summary>
    private void PopulateTreeView()
    {
      int filterOrder = 0;
      m_dicQuestions = new Dictionary<Guid, string>();
      m_dicQuestionFilterOrder = new Dictionary<Guid, int>();

      this.trvQuestions.Nodes.Clear();

      foreach (FullQuestionGroup grp in m_AO.DataAccess.LoadAllQuestionGroups(QuestionLevel.WindowQuestions, false))
      {
        IEnumerable<FullQuestion> questions = grp.Questions.Where(x => x.QuestionType == QuestionTypes.Binary || x.QuestionType == QuestionTypes.Combo);
        if (questions.Count() > 0)
        {
          trvQuestions.Nodes.Add(grp.GroupID.ToString(), grp.BackendName);
          foreach (FullQuestion question in questions)
          {
            trvQuestions.Nodes[trvQuestions.Nodes.Count - 1].Nodes.Add(new TreeNode()
            {
              Tag = question.QuestionID,
              Name = question.BackendName,
              Text = question.BackendName,
            });
            m_dicQuestions.Add(question.QuestionID, question.BackendName);
            m_dicQuestionFilterOrder.Add(question.QuestionID, filterOrder);
            filterOrder += 1;
          }
        }
      }
    }

    /// <summary>
    /// The grid is emptied first; a null list leaves it empty.
    /// </summary>
    private void PopulateDataGridView()
    {
      this.iGrid1.Rows.Clear();
      if (m_oList != null)
      {
        foreach (EntryDoorQuestionAssignment item in m_oList)
        {
          AddRow(item);
        }
      }
    }

    /// <summary>
    /// Returns No to discard changes, Yes only when the save succeeded, and Cancel when the user
    /// cancels or the save fails, so callers keep the form or the group as it is.
    /// </summary>
    private DialogResult PromptToSave()
    {
      DialogResult result = MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNoCancel);
      if (result == DialogResult.Yes)
      {
        if (TrySave()) 
          result = DialogResult.Yes;
        else
          result = DialogResult.Cancel;
      }

      return result;
    }

    /// <summary>
    /// Returns false when validation fails or an exception is shown in the error dialog; the dirty
    /// flag is cleared only after a save that succeeds.
    /// </summary>
    private bool TrySave()
    {
      try
      {
        Cursor.Current = Cursors.WaitCursor;
        if (ValidForSave())
        {
          m_AO.DataAccess.SaveEntryDoorQuestionAssignments(m_oList, CurrentGroupId);
          m_AO.ChangeControl.SaveEntryDoorTemplateChange(ChangeControlObjectTypes.EntryDoorQAAssignment);

          Cursor.Current = Cursors.Default;
          MessageBox.Show(this, Strings.SaveSucceeded);
        }
        else
        {
          return false;
        }
      }
      catch (Exception ex)
      {
        Cursor.Current = Cursors.Default;
        ErrorHandler frmError = new ErrorHandler(ex);
        frmError.ShowDialog(this);
        frmError.Dispose();
        return false;
      }
      m_bDirty = false;
      return true;
    }

    /// <summary>
    /// Walks the grid rows in display order, copies each row's main glass, definition order,
    /// category and filter order into the matching list item, and gathers messages per question
    /// name. Errors are an empty category, an empty definition order, a second main glass question
    /// and a definition order repeated within a category; any error blocks the save. A NotSet
    /// category is only a warning, and the user may go on with a Yes/No answer.
    /// </summary>
    private bool ValidForSave()
    {
      Dictionary<EntryDoorQuestionCategories, List<int>> dicDefinitionOrders = new Dictionary<EntryDoorQuestionCategories, List<int>>();
      Dictionary<string, List<string>> dicErrors = new Dictionary<string, List<string>>();
      Dictionary<string, List<string>> dicWarnings = new Dictionary<string, List<string>>();
      bool bMainGlass = false;
      EntryDoorQuestionAssignment edqa;
      bool bErrors = false;
      bool bWarnings = false;

      string sItemName;
      foreach (iGRow row in iGrid1.Rows)
      {
        edqa = m_oList.GetByQuestion((Guid)row.Tag);

        //remove existing bg colors
        foreach (iGCell cell in row.Cells)
        {
          if ((cell.BackColor == m_BCError) || (cell.BackColor == m_BCWarning))
            cell.BackColor = row.CellStyle.BackColor;
        }

        //main glass
        if (row.Cells[COLKEY_MAINGLASSQUESTION].Value == null) edqa.MainGlassQuestion = false;
        else edqa.MainGlassQuestion = (bool)row.Cells[COLKEY_MAINGLASSQUESTION].Value;

        //definition order
        if (row.Cells[COLKEY_DEFINORDER].Value != null) 
          edqa.DefinitionOrder = (int)row.Cells[COLKEY_DEFINORDER].Value;

        //filter order
        edqa.FilterOrder = m_dicQuestionFilterOrder[edqa.QuestionID];

        sItemName = row.Cells[COLKEY_QUESTION].Value.ToString();
        dicErrors.Add(sItemName, new List<string>());
        dicWarnings.Add(sItemName, new List<string>());

        //cat
        if (row.Cells[COLKEY_CATEGORY].Value == null)
        {
          dicErrors[sItemName].Add(Strings.EntryDoorQAAssignmentNullCategory);
          row.Cells[COLKEY_CATEGORY].BackColor = m_BCError;
          bErrors = true;
        }
        else
        {
          edqa.Category = (EntryDoorQuestionCategories)row.Cells[COLKEY_CATEGORY].Value;
          if (edqa.Category == EntryDoorQuestionCategories.NotSet)
          {
            dicWarnings[sItemName].Add(Strings.EntryDoorQAAssignmentCategoryNotSet);
            row.Cells[COLKEY_CATEGORY].BackColor = m_BCWarning;
            bWarnings = true;
          }
        }
        //def order
        if (row.Cells[COLKEY_DEFINORDER].Value == null)
        {
          dicErrors[sItemName].Add(Strings.EntryDoorQAAssignmentDefinitionOrder);
          row.Cells[COLKEY_DEFINORDER].BackColor = m_BCError;
          bErrors = true;
        }

        //check for multiple main glass defs
        if (edqa.MainGlassQuestion)
        {
          // The first main glass question in grid order is accepted; each later one is flagged.
          if (!bMainGlass)
            bMainGlass = true;
          else
          {
            dicErrors[sItemName].Add(Strings.EntryDoorQAAssignmentMultipleMainGlass);
            row.Cells[COLKEY_MAINGLASSQUESTION].BackColor = m_BCError;
            bErrors = true;
          }
        }

        //check for duplicate DefinitionOrder within a category
        if (!dicDefinitionOrders.ContainsKey(edqa.Category))
          dicDefinitionOrders.Add(edqa.Category, new List<int>());

        // Example: rows A and B, both in the same category with order 3; A records 3, and B's
        // order cell is marked as an error.
        if (dicDefinitionOrders[edqa.Category].Contains(edqa.DefinitionOrder))
        {
          dicErrors[sItemName].Add(Strings.EntryDoorQAAssignmentDuplicateDefinitionOrder);
          row.Cells[COLKEY_DEFINORDER].BackColor = m_BCError;
          bErrors = true;
        }
        else
        {
          dicDefinitionOrders[edqa.Category].Add(edqa.DefinitionOrder);
        }

      }

      //errors
      if (bErrors)
      {
        StringBuilder sb = new StringBuilder();
        sb.AppendLine(Strings.EntryDoorQAAssignmentErrors);
        sb.AppendLine();
        sb.AppendLine(EditorHelper.BuildMessageBodyFromDictionary(dicErrors));

        Cursor.Current = Cursors.Default;
        ZALDETIABox.Show(EditorHelper.CropMessage(sb), this.Text, MessageBoxButtons.OK, true);
        return false;
      }

      //warnings
      if (bWarnings)
      {
        StringBuilder sb = new StringBuilder();
        sb.AppendLine(Strings.EntryDoorQAAssignmentWarnings);
        sb.AppendLine();
        sb.AppendLine(EditorHelper.BuildMessageBodyFromDictionary(dicWarnings)).AppendLine();

        // The message is cropped before the closing save question is added, so that question is
        // never cut off.
        sb = new StringBuilder(EditorHelper.CropMessage(sb));

        sb.Append(Strings.EntryDoorQAAssignmentWarningsSave);

        Cursor.Current = Cursors.Default;
        if (DialogResult.Yes != ZALDETIABox.Show(sb.ToString(), this.Text, MessageBoxButtons.YesNo, true))
        {
          return false;
        }
      }

      return true;
    }

    /// <summary>
    /// When switching to a different group with unsaved changes, the user is asked first; Cancel
    /// puts the combo back on the current group. That reset re-enters this handler with an
    /// unchanged ID, so neither call reloads. The old ID is kept before the selected group is taken
    /// up, and the data is reloaded only when the ID really changed.
    /// </summary>
    private void cboFilterLevel_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (m_bUseGroups && m_bDirty && (((EntryDoorGroup)cboFilterLevel.SelectedItem).ID != CurrentGroupId))
      {
        if (this.PromptToSave() == DialogResult.Cancel)
        {
          cboFilterLevel.SelectedItem = m_oEDSGroupList.FindByID(CurrentGroupId);
        }
      }

      int oldGroupId = this.CurrentGroupId;
      if (m_bUseGroups)
      {
        m_entryDoorGroup = (EntryDoorGroup)cboFilterLevel.SelectedItem;
      }

      if (((EntryDoorGroup)cboFilterLevel.SelectedItem).ID != oldGroupId)
      {
        PopulateTreeView();
        m_oList = m_AO.DataAccess.GetEntryDoorQuestionAssignments(CurrentGroupId);
        PopulateDataGridView();
        // After a reload nothing is pending, even if the user declined to save.
        m_bDirty = false;
      }
    }

    /// <summary>
    /// In test-only mode, saving, adding, removing and grid editing are turned off, which leaves
    /// the data for viewing.
    /// </summary>
    private void InitializeForTestMode()
    {
      if (m_AO.IsTestOnlyMode)
      {
        this.btnSave.Enabled = false;
        this.btnRight.Enabled = false;
        this.btnLeft.Enabled = false;
        this.iGrid1.ReadOnly = true;
      }
    }

    /// <summary>
    /// Group nodes and questions already in the list are ignored, so each question is assigned at
    /// most once per group. The new item keeps its default values until edited in the grid.
    /// </summary>
    private void AddQuestionFromQuestionTree()
    {
      if ((trvQuestions.SelectedNode != null) && (trvQuestions.SelectedNode.Tag != null) &&
        !m_oList.ContainsQuestion((Guid)trvQuestions.SelectedNode.Tag))
      {
        m_bDirty = true;
        EntryDoorQuestionAssignment item = new EntryDoorQuestionAssignment();
        item.QuestionID = (Guid)trvQuestions.SelectedNode.Tag;
        m_oList.Add(item);
        AddRow(item);
      }
    }

    #endregion

  }
}
