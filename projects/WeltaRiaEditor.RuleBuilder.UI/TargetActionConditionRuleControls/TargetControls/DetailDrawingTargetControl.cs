/*
 * Lets the user pick one detail drawing as the target of a rule and moves that choice between the
 * combo box and a DetailDrawingDrawingRuleAction. The combo box is bound to a BindingList that
 * ReloadCustomFunctions fills from the data access object passed to Initialize, so Initialize has
 * to run before any reload. Each selection change copies the selected item into
 * m_oSelectedDetailDrawing and raises SelectedDetailDrawingChanged. LoadRuleDetails selects by ID,
 * and SaveDetailsToRule writes the cached drawing back into the action.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    public partial class DetailDrawingTargetControl : BaseControl
    {
        #region Member Variables
        /// <summary>
        /// Mirror of the combo box selection, updated only by the SelectedIndexChanged handler; it
        /// is null whenever nothing is selected.
        /// </summary>
        private DetailDrawing m_oSelectedDetailDrawing = null;
        private BindingList<DetailDrawing> m_lAvailableDetailDrawings = new BindingList<DetailDrawing>();
        private Data.IEditorDataAccess _dataAccess;
        #endregion
        public event EventHandler SelectedDetailDrawingChanged;

        public DetailDrawingTargetControl()
        {
            this.InitializeComponent();
            cbxDetailDrawings.DisplayMember = "Name";
            cbxDetailDrawings.ValueMember = "ID";
            // The combo box shows each drawing's Name and uses its ID as SelectedValue, which is
            // what LoadRuleDetails and ReloadCustomFunctions select by.
            cbxDetailDrawings.DataSource = m_lAvailableDetailDrawings;
            cbxDetailDrawings.SelectedIndexChanged += new EventHandler(cbxDetailDrawings_SelectedIndexChanged);
        }

        public void Initialize(Data.IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }

        #region Public Properties

        public DetailDrawing SelectedDetailDrawing
        {
            get
            {
                return m_oSelectedDetailDrawing;
            }
        }
        public override RuleDetailControlTypes Type
        {
            get
            {
                return RuleDetailControlTypes.Target;
            }
        }

        #endregion

        #region Public Routines
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bValid = true;

            // Both the item and the cached field are checked; the handler keeps them equal, so
            // either being null means no drawing is chosen.
            if (cbxDetailDrawings.SelectedItem == null || m_oSelectedDetailDrawing == null)
            {
                ValidationErrors.AddMessage(Strings.SelectDetailDrawingAsTarget);
                bValid = false;
            }

            return bValid;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bLoaded = true;
            DetailDrawingDrawingRuleAction oDrawRuleAction = SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction;

            if (oDrawRuleAction != null)
            {
                // Setting SelectedValue fires the selection handler, which is what updates
                // m_oSelectedDetailDrawing; the ID has to be in the list loaded by
                // ReloadCustomFunctions to be found.
                cbxDetailDrawings.SelectedValue = oDrawRuleAction.DetailDrawing.ID;
            }
            else
            {
                bLoaded = false;
                LoadErrors.AddMessage(Strings.NoTargetDetailSpecifiedForRule);
            }

            return bLoaded;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bSaved = true;
            // Save reports an error when the action is of another type or no drawing is
            // selected.
            DetailDrawingDrawingRuleAction oDrawRuleAction = SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction;

            if (m_oSelectedDetailDrawing != null && oDrawRuleAction != null)
            {
                oDrawRuleAction.DetailDrawing = m_oSelectedDetailDrawing;
            }
            else
            {
                bSaved = false;
                SaveErrors.AddMessage(Strings.SelectDetailDrawingAsTarget);
            }

            return bSaved;
        }

        public override void ReloadCustomFunctions()
        {
            List<DetailDrawing> lAllDetailDrawings = _dataAccess.GetAllDetailDrawings();

            // Clearing and refilling the bound list can move the selection and fire the handler,
            // which overwrites m_oSelectedDetailDrawing, so the previous choice is kept in a local
            // first.
            DetailDrawing oSelected = m_oSelectedDetailDrawing;
            bool bSelectedValid = false;
            m_lAvailableDetailDrawings.Clear();
            foreach (DetailDrawing oDD in lAllDetailDrawings)
            {
                m_lAvailableDetailDrawings.Add(oDD);
                // Matching is by ID, not by reference, so a freshly loaded object with the same ID
                // takes over; for example, with ID 5 selected before and drawings 3, 5 and 7
                // returned, drawing 5 is selected again.
                if (oSelected != null && oDD.ID == oSelected.ID)
                {
                    bSelectedValid = true;
                    cbxDetailDrawings.SelectedValue = oDD.ID;
                }
            }

            if (!bSelectedValid)
            {
                // When the previous drawing is gone or none was selected, the selection is cleared
                // so the combo box does not keep whichever item the refill left selected.
                cbxDetailDrawings.SelectedIndex = -1;
            }
        }
        #endregion
        #region Protected Routines
        protected virtual void OnSelectedDetailDrawingChanged()
        {
            if(SelectedDetailDrawingChanged != null)
            {
                SelectedDetailDrawingChanged(this, new EventArgs());
            }
        }
        #endregion

        #region Private Routines
        
        private void cbxDetailDrawings_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedItem is null when the index is -1, so the cast yields null rather than
            // failing.
            m_oSelectedDetailDrawing = (DetailDrawing)cbxDetailDrawings.SelectedItem;
            OnSelectedDetailDrawingChanged();
        }
        #endregion
    }
}
