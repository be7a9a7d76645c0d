/*
 * Implements a WinForms user control that lists base units from AvailableBaseUnits in a grid,
 * filters them by criteria combo boxes and a short-description text box, and lets the user edit,
 * add and remove them. Every criteria change goes through CriteriaModified. Outside edit mode it
 * calls RefreshFilteredBaseUnits, which rebuilds CurrentFilteredBaseUnits from exact template
 * matches, a substring match on the short description, and inherited assembly, part, routing-code
 * and instruction lookups through AdvaHelpClass. In edit mode the same handler writes each change
 * straight into the grid's current base unit instead. Initialize, SetAvailableTemplates and
 * SetAvailableCriteria fill the dependencies and combos, and the IsLoading flag stops bulk
 * repopulation from refiltering once per item.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using ZALDETIA.BOMGenerator.GUI.Resources;
using WeltaRiaEditor;
using ZALDETIA.BOMGenerator.Logic;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector
{
    public partial class BaseUnitSelector : UserControl
    {
        /// <summary>
        /// Holds a clone of the current base unit, taken when editing begins. EndEditing reads its
        /// LongDescription for the change log and then clears it.
        /// </summary>
        private BaseUnit oEditedBaseUnit;
        /// <summary>
        /// Stays true between BeginEditing and EndEditing. While it is set, CriteriaModified writes
        /// control values into the current base unit instead of refiltering.
        /// </summary>
        private bool bIsEditingCurrentBaseUnit = false;

        /// <summary>
        /// Set around bulk control updates so that CriteriaModified skips refiltering. Each setter
        /// saves the previous value and restores it afterwards, so nested calls keep the outer
        /// state.
        /// </summary>
        private bool IsLoading = false;
        /// <summary>
        /// Set while RefreshFilteredBaseUnits rebuilds the list, so the grid's selection churn
        /// during Clear and Add raises no CurrentBaseUnitChanged. One event is raised at the end
        /// instead.
        /// </summary>
        private bool m_bSuppressSelectionChangeEvent = false;

        /// <summary>
        /// Holds the full set of base units. Filtering reads from it, and the add and remove paths
        /// update it.
        /// </summary>
        private BindingList<BaseUnit> oAvailableBaseUnits = new BindingList<BaseUnit>();
        /// <summary>
        /// Holds the subset of AvailableBaseUnits that passes the current criteria.
        /// RefreshFilteredBaseUnits rebuilds it in place, and the grid shows it through the binding
        /// source below.
        /// </summary>
        private BindingListView<BaseUnit> oCurrentFilteredBaseUnits = new BindingListView<BaseUnit>();
        /// <summary>
        /// RefreshFilteredBaseUnitsDataBindings replaces this with a new instance, so code must
        /// read the field each time rather than keep an older reference.
        /// </summary>
        private BindingSource oCurrentFilteredBaseUnitsBinding = new BindingSource();

        /// <summary>
        /// Copied into the Type of units built from criteria. Template combos are filled only when
        /// this is Unit.
        /// </summary>
        private BaseUnitTypes oBaseUnitSelectorType = BaseUnitTypes.Unit;

        private bool _isAdvancedOptionsExpanded = true;
        private bool _showAdvancedOptionsExpander = true;

        /// <summary>
        /// Supplies data access and change logging. It is null until Initialize runs, and template
        /// loading, adding, saving and removing all dereference it.
        /// </summary>
        private WeltaRiaEditor.EditorAppObject m_oAppObject;
        private bool _forWindowBaseUnit = false;

        #region Events

        public event CurrentBaseUnitChangedHandler CurrentBaseUnitChanged;
        public event UpdatedBaseUnitHandler UpdatedBaseUnit;
        /// <summary>
        /// Subscribers decide whether a removal goes ahead: btnRemove_Click removes the unit only
        /// when the invocation returns true.
        /// </summary>
        public event RemovedBaseUnitHandler RemovedBaseUnit;
        public event AddBaseUnitHandler AddedBaseUnit;

        #endregion

        #region Constructor

        /// <summary>
        /// AutoGenerateColumns is turned off after InitializeComponent so the grid shows only the
        /// designer's nine columns, bound by DataPropertyName, instead of adding a column for every
        /// public BaseUnit property.
        /// </summary>
        public BaseUnitSelector()
        {
            InitializeComponent();

            // Do this in the code so that it can be changed into somewhere 
            // else if needed.
            this.dgvFilteredBaseUnits.AutoGenerateColumns = false;
        }

        /// <summary>
        /// Stores the application object. Call this before SetAvailableTemplates or any add, save
        /// or remove, because those read m_oAppObject.
        /// </summary>
        public void Initialize( EditorAppObject appObject)
        {            
            m_oAppObject = appObject;
        }

        #endregion

        #region Events Invokation

        protected void OnAddedBaseUnit(EventArgs e)
        {
            if (AddedBaseUnit != null)
                AddedBaseUnit(this, e);
        }

        /// <summary>
        /// Fires only while the suppress flag is clear. Intermediate grid changes during a refresh
        /// are therefore folded into the single call RefreshFilteredBaseUnits makes at its end.
        /// </summary>
        protected void OnCurrentBaseUnitChanged(EventArgs e)
        {
            if ((CurrentBaseUnitChanged != null) &&
                !m_bSuppressSelectionChangeEvent)
                CurrentBaseUnitChanged(this, e);
        }

        protected void OnUpdatedBaseUnit(UpdatedBaseUnitEventArgs e)
        {
            if (UpdatedBaseUnit != null)
                UpdatedBaseUnit(this, e);
        }

        /// <summary>
        /// With no subscriber this returns false, so nothing is removed. With several subscribers
        /// the multicast delegate returns the last handler's result.
        /// </summary>
        protected bool OnRemovedBaseUnit(BaseUnit TargetBaseUnit)
        {
            if (RemovedBaseUnit != null)
                return RemovedBaseUnit(this, new RemovedBaseUnitEventArgs(TargetBaseUnit));
            else
                return false;
        }

        #endregion

        #region Properties

        public BindingList<BaseUnit> AvailableBaseUnits
        {
            get { return oAvailableBaseUnits; }
        }

        public BindingListView<BaseUnit> CurrentFilteredBaseUnits
        {
            get { return oCurrentFilteredBaseUnits; }
        }

        /// <summary>
        /// Built fresh from the grid's selected rows on each read. It holds at most one unit unless
        /// AllowMultiSelect is turned on.
        /// </summary>
        public BaseUnitList SelectedBaseUnits
        {
            get
            {
                BaseUnitList oVal = new BaseUnitList();

                foreach (DataGridViewRow oCurrentRow in dgvFilteredBaseUnits.SelectedRows)
                    oVal.Add((BaseUnit)oCurrentRow.DataBoundItem);

                return oVal;
            }

            set { return; }
        }

        /// <summary>
        /// Returns null when there is no current row, when the row has no bound item, or when the
        /// item's ID equals the literal "&lt;New&gt;". BeginEditing and btnRemove_Click use that
        /// null to show a message instead of acting. The getter reads the grid on every call, so
        /// its result follows the current row.
        /// </summary>
        public BaseUnit CurrentBaseUnit
        {
            get
            {
                if ((dgvFilteredBaseUnits.CurrentRow != null) &&
                    (dgvFilteredBaseUnits.CurrentRow.DataBoundItem != null)
                    && (((BaseUnit)dgvFilteredBaseUnits.CurrentRow.DataBoundItem).ID != "<New>"))
                    return (BaseUnit)dgvFilteredBaseUnits.CurrentRow.DataBoundItem;
                else
                    return null;
            }
        }

        public bool IsCurrentBaseUnitAvailable
        {
            get 
            {
                if (CurrentBaseUnit == null)
                    return false;
                else
                    return true;
            }
        }

  
        /// <summary>
        /// Shows or hides the advanced button panel and flips the expander caption: "&gt;" when
        /// expanded and "&lt;" when collapsed.
        /// </summary>
        [DefaultValue(true)]
        public bool IsAdvancedOptionsExpanded
        {
            get { return _isAdvancedOptionsExpanded; }
            set
            {
                _isAdvancedOptionsExpanded = value;

                this.pnlAdvancedOptions.Visible = value;
                this.btnExpandAdvancedOptions.Text = value ? ">" : "<";
            }
        }

        public bool IsEditingCurrentBaseUnit
        {
            get { return bIsEditingCurrentBaseUnit; }
        }

        [DefaultValue(true)]
        public bool ShowAdvancedOptionsExpander
        {
            get { return _showAdvancedOptionsExpander; }
            set
            {
                _showAdvancedOptionsExpander = value;
                this.btnExpandAdvancedOptions.Visible = _showAdvancedOptionsExpander;
            }
        }

        /// <summary>
        /// Passes straight through to the grid, whose designer setting is false.
        /// </summary>
        [DefaultValue(false)]
        public bool AllowMultiSelect
        {
            get { return this.dgvFilteredBaseUnits.MultiSelect; }
            set { this.dgvFilteredBaseUnits.MultiSelect = value; }
        }


        /// <summary>
        /// Shows or hides the six template-based criteria rows together. Hidden combos keep their
        /// selection, so a value chosen before hiding still filters the list and still goes into
        /// units built from criteria.
        /// </summary>
        public bool ForWindowBaseUnit
        {
            get { return _forWindowBaseUnit; }
            set
            {
                _forWindowBaseUnit = value;
                cbxSeries.Visible = _forWindowBaseUnit;
                lblSeries.Visible = _forWindowBaseUnit;
                cbxProductType.Visible = _forWindowBaseUnit;
                lblProductType.Visible = _forWindowBaseUnit;
                cbxShape.Visible = _forWindowBaseUnit;
                lblShape.Visible = _forWindowBaseUnit;


                cbxBaseProductType.Visible = _forWindowBaseUnit;
                lblBaseProductType.Visible = _forWindowBaseUnit;
                cbxProductConfiguration.Visible = _forWindowBaseUnit;
                lblProductConfiguration.Visible = _forWindowBaseUnit;
                cbxSubUnitType.Visible = _forWindowBaseUnit;
                lblSubUnitType.Visible = _forWindowBaseUnit;
            }
        }

        /// <summary>
        /// Each Is...CriteriaSet property only tests whether the matching control's text is
        /// non-empty. RefreshFilteredBaseUnits and GenerateNewBaseUnitFromCriteria use these tests
        /// to skip unset criteria.
        /// </summary>
        public bool IsAssembliesCriteriaSet
        {
            get
            {
                if (CurrentAssembliesCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsRouteCodesCriteriaSet
        {
            get
            {
                if (CurrentRouteCodesCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsAssemblyInstructionsCriteriaSet
        {
            get
            {
                if (CurrentAssemblyInstructionsCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsPartsCriteriaSet
        {
            get
            {
                if (CurrentPartsCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsPartInstructionsCriteriaSet
        {
            get
            {
                if (CurrentPartInstructionsCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsSeriesCriteriaSet
        {
            get
            {
                if (CurrentSeriesCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsProductTypeCriteriaSet
        {
            get
            {
                if (CurrentProductTypeCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsShapeCriteriaSet
        {
            get
            {
                if (CurrentShapeCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsProductConfigurationCriteriaSet
        {
            get
            {
                if (CurrentProductConfigurationCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsBaseProductTypeCriteriaSet
        {
            get
            {
                if (CurrentBaseProductTypeCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsSubUnitTypeCriteriaSet
        {
            get
            {
                if (CurrentSubUnitTypeCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }

        public bool IsShortDescriptionTypeCriteriaSet
        {
            get
            {
                if (CurrentShortDescriptionCriteria.Length > 0)
                    return true;
                else
                    return false;
            }
        }


        /// <summary>
        /// Each of the five advanced criteria returns the combo text. The text is empty when the
        /// blank first entry added by SetAvailableCriteria is selected.
        /// </summary>
        public string CurrentAssembliesCriteria
        {
            get
            {
                if (cbxAssemblies.Text != "")
                    return cbxAssemblies.Text.ToString();
                else
                    return "";
            }
        }

        public string CurrentRouteCodesCriteria
        {
            get
            {
                if (cbxRouteCodes.Text != "")
                    return cbxRouteCodes.Text.ToString();
                else
                    return "";
            }
        }

        public string CurrentAssemblyInstructionsCriteria
        {
            get
            {
                if (cbxAssemblyInstructions.Text != "")
                    return cbxAssemblyInstructions.Text.ToString();
                else
                    return "";
            }
        }

        public string CurrentPartsCriteria
        {
            get
            {
                if (cbxParts.Text != "")
                    return cbxParts.Text.ToString();
                else
                    return "";
            }
        }

        public string CurrentPartInstructionsCriteria
        {
            get
            {
                if (cbxPartInstructions.Text != "")
                    return cbxPartInstructions.Text.ToString();
                else
                    return "";
            }
        }

        /// <summary>
        /// Each template criterion returns the combo's displayed text. Filtering compares this
        /// text, not the template ID, against the base unit's matching string property.
        /// </summary>
        public string CurrentSeriesCriteria
        {
            get { return cbxSeries.Text; }
        }


        public string CurrentProductTypeCriteria
        {
            get { return cbxProductType.Text; }
        }


        public string CurrentShapeCriteria
        {
            get { return cbxShape.Text; }
        }


        public string CurrentProductConfigurationCriteria
        {
            get { return cbxProductConfiguration.Text; }
        }


        public string CurrentBaseProductTypeCriteria
        {
            get { return cbxBaseProductType.Text; }
        }

        public string CurrentSubUnitTypeCriteria
        {
            get { return cbxSubUnitType.Text; }
        }

        public string CurrentShortDescriptionCriteria
        {
            get { return tbxShortDescription.Text; }
        }

        /// <summary>
        /// The default matches the field initializer, so the designer does not serialize the value
        /// when it is left at Unit.
        /// </summary>
        [DefaultValue(BaseUnitTypes.Unit)]
        public BaseUnitTypes BaseUnitSelectorType
        {
            get { return oBaseUnitSelectorType; }
            set { oBaseUnitSelectorType = value; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Scans only the grid's rows, which hold the filtered list, and matches each bound item
        /// with ==. On a match it sets CurrentCell to column 1, the short-description column in
        /// designer order, which moves the current row and raises SelectionChanged. It returns
        /// false when the unit has been filtered out.
        /// </summary>
        public bool SetCurrentBaseUnit(BaseUnit SourceBaseUnit)
        {
            foreach (DataGridViewRow oCurrentRow in dgvFilteredBaseUnits.Rows)
            {
                if ((BaseUnit)oCurrentRow.DataBoundItem == SourceBaseUnit)
                {
                    dgvFilteredBaseUnits.CurrentCell = oCurrentRow.Cells[1];
                    return true;
                }
            }

            return false;
        }



        /// <summary>
        /// Builds an unsaved unit with ID "-1" and the selector's type. It copies each template
        /// criterion's text and selected template ID only when that criterion is set; unset fields
        /// keep BaseUnit's defaults, and the five advanced criteria are never copied. Example: with
        /// only Series and Shape chosen, Series, SeriesID, Shape, ShapeID and Type are filled and
        /// the rest stay untouched.
        /// </summary>
        public BaseUnit GenerateNewBaseUnitFromCriteria()
        {
            BaseUnit oVal = new BaseUnit();

            oVal.ID = "-1";
            oVal.Type = BaseUnitSelectorType;

            if (IsSeriesCriteriaSet)
            {
                oVal.Series = CurrentSeriesCriteria;
                oVal.SeriesID = GetSelectedTemplateID(cbxSeries);
            }
            if (IsProductTypeCriteriaSet)
            {
                oVal.ProductType = CurrentProductTypeCriteria;
                oVal.ProductTypeID = GetSelectedTemplateID(cbxProductType);
            }
            if (IsShapeCriteriaSet)
            {
                oVal.Shape = CurrentShapeCriteria;
                oVal.ShapeID = GetSelectedTemplateID(cbxShape);
            }
            if (IsProductConfigurationCriteriaSet)
            {
                oVal.ProductConfiguration = CurrentProductConfigurationCriteria;
                oVal.ProductConfigurationID = GetSelectedTemplateID(cbxProductConfiguration);
            }
            if (IsBaseProductTypeCriteriaSet)
            {
                oVal.BaseProductType = CurrentBaseProductTypeCriteria;
                oVal.BaseProductTypeID = GetSelectedTemplateID(cbxBaseProductType);
            }
            if (IsSubUnitTypeCriteriaSet)
            {
                oVal.SubUnitType = CurrentSubUnitTypeCriteria;
                oVal.SubUnitTypeID = GetSelectedTemplateID(cbxSubUnitType);
            }
            if (IsShortDescriptionTypeCriteriaSet)
            {
                oVal.ShortDescription = CurrentShortDescriptionCriteria;
            }

            return oVal;
        }
        
        /// <summary>
        /// The steps run in a fixed order. The unit is generated, persisted through the helper
        /// (which returns its new key by the out parameter), given that key in place of "-1",
        /// logged as Added, then added to AvailableBaseUnits and refiltered. It must be in the
        /// refiltered list before SetCurrentBaseUnit can find its row. If the advanced criteria
        /// exclude it, the selection attempt returns false and is ignored.
        /// </summary>
        public BaseUnit AddNewBaseUnitFromCriteria(AdvancedHelperClass SourceAHC,bool SetAsCurrent)
        {
            Object oNewPropertyID;
            BaseUnit oNewBaseUnit = GenerateNewBaseUnitFromCriteria();
            SourceAHC.AddBaseUnit(oNewBaseUnit,out oNewPropertyID);
            oNewBaseUnit.ID = oNewPropertyID.ToString();
            m_oAppObject.ChangeControl.SaveBOMBaseUnitChange(oNewBaseUnit.ID, oNewBaseUnit.LongDescription, string.Empty, oNewBaseUnit.Type.ToString(), WeltaRiaEditor.ChangeControlActions.Added);
            AvailableBaseUnits.Add(oNewBaseUnit);
            RefreshFilteredBaseUnits();

            if (SetAsCurrent)
                SetCurrentBaseUnit(oNewBaseUnit);
            
            return oNewBaseUnit;
        }



        /// <summary>
        /// Selects each template combo by ID and sets the description text. Each assignment fires
        /// CriteriaModified, which refilters outside edit mode or writes the value back into the
        /// current unit inside it.
        /// </summary>
        public void UpdateCriteriaFromBaseUnit(BaseUnit SourceBaseUnit)
        {
            SetSelectedTemplateID(cbxSeries, SourceBaseUnit.SeriesID);
            SetSelectedTemplateID(cbxProductType, SourceBaseUnit.ProductTypeID);
            SetSelectedTemplateID(cbxShape, SourceBaseUnit.ShapeID);
            SetSelectedTemplateID(cbxProductConfiguration, SourceBaseUnit.ProductConfigurationID);
            SetSelectedTemplateID(cbxBaseProductType, SourceBaseUnit.BaseProductTypeID);
            SetSelectedTemplateID(cbxSubUnitType, SourceBaseUnit.SubUnitTypeID);

            tbxShortDescription.Text = SourceBaseUnit.ShortDescription;
        }

        /// <summary>
        /// Expects the combo to be filled by SetAvailableTemplates, with Template items and the
        /// placeholder at index 0. A null ID or an ID not found falls back to index 0. Example:
        /// with items [placeholder, ID 7, ID 9], templateID 9 selects index 2 and templateID 4
        /// selects index 0.
        /// </summary>
        private void SetSelectedTemplateID(ComboBox control, int? templateID)
        {
            if (templateID.HasValue)
            {
                //start at 1 to skip the null entry (containing an empty template)
                for (int i = 1; i < control.Items.Count; i++)
                {
                    if (((Template)control.Items[i]).ID == templateID.Value)
                    {
                        control.SelectedIndex = i;
                        return;
                    }
                }
            }

            control.SelectedIndex = 0;

        }



        /// <summary>
        /// Collects the distinct non-empty values of one property across all available units, in
        /// first-seen order. Example: Series values "A", "", "A", "B" give ["A", "B"]. An unlisted
        /// enum value leaves the value empty, so nothing is added for it.
        /// </summary>
        public string[] GetUniqueAvailableBaseUnitPropertyValues(BaseUnitFilterableProperties TargetProperty)
        {
            List<string> oVal = new List<string>();

            foreach (BaseUnit oB in AvailableBaseUnits)
            {
                string sPropertyValue = "";

                switch (TargetProperty)
                {
                    case BaseUnitFilterableProperties.Series:
                        sPropertyValue = oB.Series;
                        break;
                    case BaseUnitFilterableProperties.ProductType:
                        sPropertyValue = oB.ProductType;
                        break;
                    case BaseUnitFilterableProperties.Shape:
                        sPropertyValue = oB.Shape;
                        break;
                    case BaseUnitFilterableProperties.ProductConfiguration:
                        sPropertyValue = oB.ProductConfiguration;
                        break;
                    case BaseUnitFilterableProperties.BaseProductType:
                        sPropertyValue = oB.BaseProductType;
                        break;
                    case BaseUnitFilterableProperties.SubUnitType:
                        sPropertyValue = oB.SubUnitType;
                        break;
                    case BaseUnitFilterableProperties.ShortDescription:
                        sPropertyValue = oB.ShortDescription;
                        break;
                    default:
                        break;
                }

                // List.Contains uses case-sensitive string equality, so "a" and "A" are both kept
                // as separate values.
                if (sPropertyValue.Length > 0)
                    if (!oVal.Contains(sPropertyValue))
                        oVal.Add(sPropertyValue);
            }

            return oVal.ToArray();
        }


        /// <summary>
        /// Filters in two stages. The cheap string comparisons run first, and the advanced lookups
        /// run only for units that survive them. When the list is done, the method sets the
        /// empty-result label and the Add button, re-sorts the list, and raises one selection
        /// event. Example: Series "S1" plus description "door" keeps a unit with Series "S1" and
        /// ShortDescription "Front door", and drops one in series "S2".
        /// </summary>
        private void RefreshFilteredBaseUnits()
        {
            m_bSuppressSelectionChangeEvent = true;

            CurrentFilteredBaseUnits.Clear();

            foreach (BaseUnit oBU in AvailableBaseUnits)
            {
                bool IsInList = true;

                // Each template criterion is an exact, case-sensitive match on the displayed text.
                // A unit whose Series is "s1" fails a criterion of "S1".
                if (IsSeriesCriteriaSet && oBU.Series != CurrentSeriesCriteria)
                    IsInList = false;
                if (IsProductTypeCriteriaSet && oBU.ProductType != CurrentProductTypeCriteria)
                    IsInList = false;
                if (IsShapeCriteriaSet && oBU.Shape != CurrentShapeCriteria)
                    IsInList = false;
                if (IsProductConfigurationCriteriaSet && oBU.ProductConfiguration != CurrentProductConfigurationCriteria)
                    IsInList = false;
                if (IsBaseProductTypeCriteriaSet && oBU.BaseProductType != CurrentBaseProductTypeCriteria)
                    IsInList = false;
                if (IsSubUnitTypeCriteriaSet && oBU.SubUnitType != CurrentSubUnitTypeCriteria)
                    IsInList = false;
                // String.Contains is ordinal and case-sensitive: "door" matches "Front door" but
                // not "Door panel".
                if (IsShortDescriptionTypeCriteriaSet && !(oBU.ShortDescription.Contains(CurrentShortDescriptionCriteria)))
                    IsInList = false;
               
                // The advanced checks call into the helper for inherited data, so they run only
                // for units that already passed the string tests. Each failing check clears
                // IsInList.
                if (IsInList)
                {
                    

                    if(this.IsAssembliesCriteriaSet  && !CheckAssemblyFilterFromBaseUnit(oBU))
                    {
                        IsInList = false;
                    }

                    if (IsPartsCriteriaSet && !CheckPartCodesFromBaseUnit(oBU))
                    {
                        IsInList = false;
                    }

                    if (IsRouteCodesCriteriaSet && !CheckRoutedFilterFromBaseUnit(oBU))
                    {
                        IsInList = false;
                    }

                    if (IsPartInstructionsCriteriaSet && !CheckPartInstructionFilterFromBaseUnit(oBU))
                    {
                        IsInList = false;
                    }

                    if (IsAssemblyInstructionsCriteriaSet && !CheckAssemblyInstructionFilterFromBaseUnit(oBU))
                    {
                        IsInList = false;
                    }

                }

               

                if (IsInList)
                    CurrentFilteredBaseUnits.Add(oBU);
            }

            // Shows the "no base unit found" label only when the filter left nothing.
            if (CurrentFilteredBaseUnits.Count > 0)
            {
                lblNoBaseUnitFound.Visible = false;
                btnAdd.Enabled = false;

            }
            else
            {
                lblNoBaseUnitFound.Visible = true;
                btnAdd.Enabled = true;
            }

            // Add's final state comes from CheckForNewBaseUnitCriteria, which runs after the count
            // test and overwrites the value it set. Add is therefore enabled only when the exact
            // criteria combination does not exist yet.
            if (CheckForNewBaseUnitCriteria())
            {
                btnAdd.Enabled = true;

            }
            else
            {
                btnAdd.Enabled = false;
            }

            // Assigning the sort string again makes the binding source apply it to the rebuilt
            // list, so the grid keeps its ordering after Clear and Add.
            oCurrentFilteredBaseUnitsBinding.Sort = oCurrentFilteredBaseUnitsBinding.Sort;

            // The flag is cleared before the final notification; otherwise
            // OnCurrentBaseUnitChanged would drop it.
            m_bSuppressSelectionChangeEvent = false;

            OnCurrentBaseUnitChanged(new EventArgs());
        }

        /// <summary>
        /// Returns true when no available unit equals all seven criteria values exactly. Here the
        /// short description is compared with equality, not as a substring, and an empty list also
        /// returns true. The loop stops at the first full match. Example: criteria Series "S1" with
        /// all else blank match a unit whose seven fields are "S1" and six empty strings, so the
        /// result is false.
        /// </summary>
        private bool CheckForNewBaseUnitCriteria()
        {
            bool IsNotInList = true;

            foreach (BaseUnit oBU in AvailableBaseUnits)
            {
                IsNotInList = false;
                if (oBU.Series != CurrentSeriesCriteria)
                    IsNotInList = true;
                else if (oBU.ProductType != CurrentProductTypeCriteria)
                    IsNotInList = true;
                else if (oBU.Shape != CurrentShapeCriteria)
                    IsNotInList = true;
                else if (oBU.ProductConfiguration != CurrentProductConfigurationCriteria)
                    IsNotInList = true;
                else if (oBU.BaseProductType != CurrentBaseProductTypeCriteria)
                    IsNotInList = true;
                else if (oBU.SubUnitType != CurrentSubUnitTypeCriteria)
                    IsNotInList = true;
                else if (oBU.ShortDescription != CurrentShortDescriptionCriteria)
                    IsNotInList = true;

                if (!IsNotInList)
                    break;
            }

            return IsNotInList;
        }

        public BaseUnit FilterBaseUnit { get; set; }

        /// <summary>
        /// Sets the available templates for the base unit selector. This should only be used for BaseUnitSelectorType.Unit
        /// </summary>
        public void SetAvailableTemplates()
        {
            // For other selector types the combos keep their contents, and only the refilter at
            // the end runs.
            if (this.BaseUnitSelectorType == BaseUnitTypes.Unit)
            {
                // Saves the caller's loading state so that a call made inside another bulk update
                // does not clear it early.
                bool IsFirstLoading = this.IsLoading;
                this.IsLoading = true;

                //get the list of templates from the data layer
                TemplateList templates = m_oAppObject.DataAccess.GetAllTemplates();

                //create a list for each template type
                List<Template> seriesTemplates = new List<Template>();
                List<Template> productTypeTemplates = new List<Template>();
                List<Template> shapeTemplates = new List<Template>();
                List<Template> ProductConfigTemplates = new List<Template>();
                List<Template> SubUnitTemplates = new List<Template>();

                //sort the templates into collections based on their type
                foreach (Template template in templates)
                {
                    // Inactive templates and types outside the five listed cases are dropped.
                    if (template.Active)
                    {
                        switch (template.Type)
                        {
                            case TemplateTypes.Series:
                                seriesTemplates.Add(template);
                                break;

                            case TemplateTypes.ProductConfiguration:
                                ProductConfigTemplates.Add(template);
                                break;

                            case TemplateTypes.ProductType:
                                productTypeTemplates.Add(template);
                                break;

                            case TemplateTypes.Shape:
                                shapeTemplates.Add(template);
                                break;

                            case TemplateTypes.SubUnitType:
                                SubUnitTemplates.Add(template);
                                break;

                        }
                    }
                }

                //sort each list 
                seriesTemplates.Sort((x, y) => { return x.DisplayName.CompareTo(y.DisplayName); });
                // Every list is ordered by DisplayName using String.CompareTo, which is
                // culture-sensitive.
                productTypeTemplates.Sort((x, y) => { return x.DisplayName.CompareTo(y.DisplayName); });
                shapeTemplates.Sort((x, y) => { return x.DisplayName.CompareTo(y.DisplayName); });
                ProductConfigTemplates.Sort((x, y) => { return x.DisplayName.CompareTo(y.DisplayName); });
                SubUnitTemplates.Sort((x, y) => { return x.DisplayName.CompareTo(y.DisplayName); });

                // The standard product configuration is inserted at the front when it is absent,
                // so it sits right after the placeholder regardless of the sort.
                if (!ProductConfigTemplates.Any(x => x.ID == Template.ProductConfigStandard.ID))
                {
                    ProductConfigTemplates.Insert(0, Template.ProductConfigStandard);
                }

                //create a null entry to add to the top of the templates
                Template tempNullEntry = new Template()
                {
                    Active = true,
                    BackendName = string.Empty,
                    DisplayName = string.Empty,
                    ID = -1,
                    Type = TemplateTypes.NotSpecified
                };

                // The same placeholder object, with ID -1, heads all six combos at index 0.
                // GetSelectedTemplateID treats that index as no template, and
                // SetSelectedTemplateID falls back to it. BeginUpdate and EndUpdate hold off
                // repainting while the items are swapped.
                cbxSeries.BeginUpdate();
                cbxSeries.Items.Clear();
                cbxSeries.Items.Add(tempNullEntry);
                cbxSeries.Items.AddRange(seriesTemplates.ToArray());
                cbxSeries.EndUpdate();

                cbxProductType.BeginUpdate();
                cbxProductType.Items.Clear();
                cbxProductType.Items.Add(tempNullEntry);
                cbxProductType.Items.AddRange(productTypeTemplates.ToArray());
                cbxProductType.EndUpdate();

                cbxShape.BeginUpdate();
                cbxShape.Items.Clear();
                cbxShape.Items.Add(tempNullEntry);
                cbxShape.Items.AddRange(shapeTemplates.ToArray());
                cbxShape.EndUpdate();

                cbxBaseProductType.BeginUpdate();
                cbxBaseProductType.Items.Clear();
                cbxBaseProductType.Items.Add(tempNullEntry);
                // The base-product-type combo is filled from the product-type templates, so both
                // combos offer the same choices.
                cbxBaseProductType.Items.AddRange(productTypeTemplates.ToArray());
                cbxBaseProductType.EndUpdate();

                cbxProductConfiguration.BeginUpdate();
                cbxProductConfiguration.Items.Clear();
                cbxProductConfiguration.Items.Add(tempNullEntry);
                cbxProductConfiguration.Items.AddRange(ProductConfigTemplates.ToArray());
                cbxProductConfiguration.EndUpdate();

                cbxSubUnitType.BeginUpdate();
                cbxSubUnitType.Items.Clear();
                cbxSubUnitType.Items.Add(tempNullEntry);
                cbxSubUnitType.Items.AddRange(SubUnitTemplates.ToArray());
                cbxSubUnitType.EndUpdate();

                // Restored before the refresh below so that RefreshFilteredBaseUnits sees the
                // caller's state.
                this.IsLoading = IsFirstLoading;
            }
            // Runs for every selector type, so the grid always reflects the current combo contents
            // after this call.
            RefreshFilteredBaseUnits();
        }

        /// <summary>
        /// Each combo gets a blank string first and then the names from its list, without duplicate
        /// removal. The designer sets Sorted on these five combos, and the empty string sorts
        /// first, so the blank stays at index 0 where ClearAllCriteriaFields selects it.
        /// </summary>
        public void SetAvailableCriteria(AssemblyList assemblies, RoutingCodeList routingCodes, InstructionList assemblyInstructions, PartList parts, InstructionList partInstructions)
        {
            bool IsFirstLoading = this.IsLoading;
            this.IsLoading = true;

            cbxAssemblies.BeginUpdate();
            cbxAssemblies.Items.Clear();

            cbxAssemblies.Items.Add(string.Empty);


            foreach (Assembly oCurrentAssembly in assemblies)
                cbxAssemblies.Items.Add(oCurrentAssembly.Name);
            cbxAssemblies.EndUpdate();

            cbxRouteCodes.BeginUpdate();
            cbxRouteCodes.Items.Clear();
            cbxRouteCodes.Items.Add(string.Empty);

            foreach (RoutingCode oCurrentRoutingCode in routingCodes)
                cbxRouteCodes.Items.Add(oCurrentRoutingCode.Code);
            cbxRouteCodes.EndUpdate();

            cbxAssemblyInstructions.BeginUpdate();
            cbxAssemblyInstructions.Items.Clear();
            cbxAssemblyInstructions.Items.Add(string.Empty);



            foreach (Instruction oCurrentInstruction in assemblyInstructions)
                cbxAssemblyInstructions.Items.Add(oCurrentInstruction.Name);
            cbxAssemblyInstructions.EndUpdate();

            cbxParts.BeginUpdate();
            cbxParts.Items.Clear();
            cbxParts.Items.Add(string.Empty);


            foreach (Part oCurrentPart in parts)
                cbxParts.Items.Add(oCurrentPart.Name);
            cbxParts.EndUpdate();

            cbxPartInstructions.BeginUpdate();
            cbxPartInstructions.Items.Clear();
            cbxPartInstructions.Items.Add(string.Empty);


            foreach (Instruction oCurrentInstruction in partInstructions)
                cbxPartInstructions.Items.Add(oCurrentInstruction.Name);
            cbxPartInstructions.EndUpdate();

            this.IsLoading = IsFirstLoading;

            // One refresh covers all five repopulated combos, since IsLoading blocked the
            // per-change refilters.
            RefreshFilteredBaseUnits();
        }

        private void RefreshAllBindings()
        {
            RefreshFilteredBaseUnitsDataBindings();
        }



        /// <summary>
        /// Creates a new BindingSource over the filtered list on each call. Nulling the grid's
        /// DataSource first forces a full rebind to the new source. The sort keys match the
        /// columns' DataPropertyName values and are applied after binding.
        /// </summary>
        private void RefreshFilteredBaseUnitsDataBindings()
        {
            oCurrentFilteredBaseUnitsBinding = new BindingSource();
            oCurrentFilteredBaseUnitsBinding.DataSource = CurrentFilteredBaseUnits;

            dgvFilteredBaseUnits.DataSource = null;
            dgvFilteredBaseUnits.DataSource = oCurrentFilteredBaseUnitsBinding;

            oCurrentFilteredBaseUnitsBinding.Sort = "ShortDescription, Series, ProductType, Shape, ProductConfiguration, BaseProductType, SubUnitType";
        }

        /// <summary>
        /// Resets eleven combos and the text box under IsLoading, so their change events do not
        /// refilter one by one; a single refresh follows. Only combos that have items are reset,
        /// and their index 0 is the blank or placeholder entry the fill methods insert. In edit
        /// mode the editing branch of CriteriaModified ignores IsLoading, so EndEditing clears the
        /// edit flag before calling this.
        /// </summary>
        public void ClearAllCriteriaFields()
        {
            bool IsFirstLoading = this.IsLoading;
            this.IsLoading = true;

            if (cbxSeries.Items.Count > 0)
                cbxSeries.SelectedIndex = 0;
            if (cbxProductType.Items.Count > 0)
                cbxProductType.SelectedIndex = 0;
            if (cbxShape.Items.Count > 0)
                cbxShape.SelectedIndex = 0;
            if (cbxProductConfiguration.Items.Count > 0)
                cbxProductConfiguration.SelectedIndex = 0;
            if (cbxBaseProductType.Items.Count > 0)
                cbxBaseProductType.SelectedIndex = 0;
            if (cbxSubUnitType.Items.Count > 0)
                cbxSubUnitType.SelectedIndex = 0;
            if (cbxAssemblies.Items.Count > 0)
                cbxAssemblies.SelectedIndex = 0;
            if (cbxRouteCodes.Items.Count > 0)
                cbxRouteCodes.SelectedIndex = 0;
            if (cbxAssemblyInstructions.Items.Count > 0)
                cbxAssemblyInstructions.SelectedIndex = 0;
            if (cbxParts.Items.Count > 0)
                cbxParts.SelectedIndex = 0;
            if (cbxPartInstructions.Items.Count > 0)
                cbxPartInstructions.SelectedIndex = 0;
            tbxShortDescription.Text = "";

            this.IsLoading = IsFirstLoading;

            RefreshFilteredBaseUnits();
        }



        /// <summary>
        /// With a current unit, this locks the advanced filters, snapshots the unit, enters edit
        /// mode, loads the unit into the criteria controls, and switches the buttons to Save and
        /// Cancel. Without one, it only shows a message.
        /// </summary>
        protected void BeginEditing()
        {
            if (CurrentBaseUnit != null)
            {

                NewFilterCriteriaEnable(false);

                // The clone is taken before any control changes, so it keeps the pre-edit
                // LongDescription for the change log.
                oEditedBaseUnit = (BaseUnit)CurrentBaseUnit.Clone();

                // The flag is set before UpdateCriteriaFromBaseUnit. The combo changes that call
                // fires therefore go through the edit branch and write the controls' values back
                // into this same unit instead of refiltering. A template ID that is not among the
                // loaded items comes back as the placeholder's value.
                bIsEditingCurrentBaseUnit = true;

                UpdateCriteriaFromBaseUnit(CurrentBaseUnit);

                btnEdit.Enabled = false;
                btnSave.Enabled = btnCancel.Enabled = true;
                btnExpandAdvancedOptions.Enabled = false;
                // Disabling the grid fixes the current row, which CurrentBaseUnit reads on every
                // access during the edit.
                dgvFilteredBaseUnits.Enabled = false;
                btnRemove.Enabled = false;
            }
            else
            {
                // ParentForm can be null when the control is not hosted in a form; the caption
                // then falls back to an empty string.
                MessageBox.Show(Resources.Strings.CreateBOMTemplateBeforeAction, this.ParentForm?.Text ?? string.Empty, MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// Enables the New Filter i.e., Assembly, Parts etc.. Criteria
        /// when any changes are to be saved else disable them
        /// </summary>
        /// <param name="IsEnable">bool true/false</param>
        private void NewFilterCriteriaEnable(bool IsEnable)
        {
            //Enable disable all the controls for New filter 
            this.cbxAssemblies.Enabled = IsEnable;
            this.cbxRouteCodes.Enabled = IsEnable;
            this.cbxAssemblyInstructions.Enabled = IsEnable;
            this.cbxParts.Enabled = IsEnable;
            this.cbxPartInstructions.Enabled = IsEnable;

        }


        /// <summary>
        /// The order is needed. The update event and the log read CurrentBaseUnit and the clone
        /// before the clone is cleared, and the edit flag is cleared before ClearAllCriteriaFields
        /// resets the controls.
        /// </summary>
        protected void EndEditing(bool SaveChanges)
        {
            //Enable new filter controls
            NewFilterCriteriaEnable(true); 

            if (SaveChanges)
            {
                // The log entry passes the current unit's LongDescription together with the
                // pre-edit clone's LongDescription.
                OnUpdatedBaseUnit(new UpdatedBaseUnitEventArgs(CurrentBaseUnit));
                m_oAppObject.ChangeControl.SaveBOMBaseUnitChange(CurrentBaseUnit.ID, CurrentBaseUnit.LongDescription, oEditedBaseUnit.LongDescription, CurrentBaseUnit.Type.ToString(), ChangeControlActions.Modified);
            }
            oEditedBaseUnit = null;

            bIsEditingCurrentBaseUnit = false;

            btnEdit.Enabled = true;
            btnSave.Enabled = btnCancel.Enabled = false;
            btnExpandAdvancedOptions.Enabled = true;
            dgvFilteredBaseUnits.Enabled = true;
            btnRemove.Enabled = true;

            // Runs after the edit flag is cleared, so resetting the controls refilters the grid
            // instead of blanking the fields of the unit just edited.
            ClearAllCriteriaFields();
        }

        #endregion

        #region Events Handling

        /// <summary>
        /// Binds the grid under IsLoading, then runs one refilter with loading cleared so that the
        /// initial list and button states are computed.
        /// </summary>
        private void BaseUnitSelector_Load(object sender, EventArgs e)
        {
            this.IsLoading = true;
            RefreshAllBindings();
            this.IsLoading = false;

            RefreshFilteredBaseUnits();
        }

        /// <summary>
        /// The handler dispatches on the sender's designer Name string, so renaming a control needs
        /// a matching case label here. In edit mode it ignores IsLoading, and the grid Refresh
        /// redraws the edited row. Otherwise it refilters unless a bulk update is in progress.
        /// </summary>
        private void CriteriaModified(object sender, EventArgs e)
        {
            if (IsEditingCurrentBaseUnit)
            {
                Control oLargeControl = (Control)sender;

                switch (oLargeControl.Name)
                {
                    case "cbxSeries":
                        CurrentBaseUnit.Series = ((ComboBox)oLargeControl).Text;                        
                        CurrentBaseUnit.SeriesID = GetSelectedTemplateID((ComboBox)oLargeControl);
                        break;
                    case "cbxProductType":
                        CurrentBaseUnit.ProductType = ((ComboBox)oLargeControl).Text;
                        CurrentBaseUnit.ProductTypeID = GetSelectedTemplateID((ComboBox)oLargeControl);
                        break;
                    case "cbxShape":
                        CurrentBaseUnit.Shape = ((ComboBox)oLargeControl).Text;
                        CurrentBaseUnit.ShapeID = GetSelectedTemplateID((ComboBox)oLargeControl);
                        break;
                    case "cbxProductConfiguration":
                        CurrentBaseUnit.ProductConfiguration = ((ComboBox)oLargeControl).Text;
                        CurrentBaseUnit.ProductConfigurationID = GetSelectedTemplateID((ComboBox)oLargeControl);
                        break;
                    case "cbxBaseProductType":
                        CurrentBaseUnit.BaseProductType = ((ComboBox)oLargeControl).Text;
                        CurrentBaseUnit.BaseProductTypeID = GetSelectedTemplateID((ComboBox)oLargeControl);
                        break;
                    case "cbxSubUnitType":
                        CurrentBaseUnit.SubUnitType = ((ComboBox)oLargeControl).Text;
                        CurrentBaseUnit.SubUnitTypeID = GetSelectedTemplateID((ComboBox)oLargeControl);
                        break;
                    case "tbxShortDescription":
                        CurrentBaseUnit.ShortDescription = ((TextBox)oLargeControl).Text;
                        break;
                    default:
                        break;
                }

                dgvFilteredBaseUnits.Refresh();
            }
            else
            {
                // Skipped during bulk updates; those methods refresh once when they finish.
                if (!IsLoading)
                {
                    RefreshFilteredBaseUnits();
                }
            }
        }

        /// <summary>
        /// Index 0 (the placeholder) and -1 (no selection) both give null. Any higher index must
        /// hold a Template, because SelectedItem is cast to one.
        /// </summary>
        private int? GetSelectedTemplateID(ComboBox control)
        {
            if (control.SelectedIndex > 0)
            {
                return ((Template)control.SelectedItem).ID;
            }
            else
            {
                return null;
            }
        }
        /// <summary>
        /// Forwards every grid selection change. The suppress flag filters out those caused by a
        /// refresh.
        /// </summary>
        private void dgvFilteredBaseUnits_SelectionChanged(object sender, EventArgs e)
        {
            OnCurrentBaseUnitChanged(new EventArgs());
        }

        private void btnClearAll_Click(object sender, EventArgs e)
        {
            ClearAllCriteriaFields();
        }

        private void btnExpandAdvancedOptions_Click(object sender, EventArgs e)
        {
            // Toggles through the property so that the panel visibility and the caption change
            // together.
            IsAdvancedOptionsExpanded = !IsAdvancedOptionsExpanded;
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            // The flag checks on Edit, Save and Cancel keep a repeated click from beginning or
            // ending an edit twice.
            if (!IsEditingCurrentBaseUnit)
                BeginEditing();
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            if (IsEditingCurrentBaseUnit)
                EndEditing(true);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (IsEditingCurrentBaseUnit)
                EndEditing(false);
        }


        /// <summary>
        /// Removal goes ahead only when a current unit exists and the RemovedBaseUnit handler
        /// returns true. With no current unit a message is shown; a veto does nothing.
        /// </summary>
        private void btnRemove_Click(object sender, EventArgs e)
        {
            if (CurrentBaseUnit != null && OnRemovedBaseUnit(CurrentBaseUnit))
            {
                // The log runs before the unit leaves the lists, while CurrentBaseUnit still
                // resolves to it.
                m_oAppObject.ChangeControl.SaveBOMBaseUnitChange(CurrentBaseUnit.ID , CurrentBaseUnit.LongDescription, string.Empty, CurrentBaseUnit.Type.ToString(), ChangeControlActions.Removed);
                AvailableBaseUnits.Remove(CurrentBaseUnit);
                // Refiltering rebuilds the grid without the removed unit and raises one selection
                // event.
                RefreshFilteredBaseUnits();
            }
            else if (CurrentBaseUnit == null)
                MessageBox.Show(Resources.Strings.CreateBOMTemplateBeforeAction, this.ParentForm?.Text ?? string.Empty, MessageBoxButtons.OK);
        }

        /// <summary>
        /// Sets the three buttons directly. RefreshFilteredBaseUnits and btnAdd_Click also set
        /// btnAdd.Enabled on their own terms after this runs.
        /// </summary>
        public void UpdateLockedStates(bool IsLocked)
        {
            btnEdit.Enabled = !IsLocked;
            btnRemove.Enabled = !IsLocked;
            btnAdd.Enabled = !IsLocked;
        }
        #endregion

        /// <summary>
        /// Rebinds the grid to a new binding source and raises AddedBaseUnit for the host. Add then
        /// stays disabled until the next refilter recomputes it.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            RefreshFilteredBaseUnitsDataBindings();

            OnAddedBaseUnit(new EventArgs());
            btnAdd.Enabled = false;
        }

        #region Base Unit Filter check

        private AdvancedHelperClass _AdvaHelpClass;

        /// <summary>
        /// Every advanced filter check reads this helper, so it must be set before any advanced
        /// criterion is chosen. When it is null, each check ends with false and the unit is
        /// filtered out.
        /// </summary>
        public AdvancedHelperClass AdvaHelpClass
        {
            get { return _AdvaHelpClass; }
            set { _AdvaHelpClass = value; }
        }




        /// <summary>
        /// Each check below clears this list and puts the unit under test into it.
        /// </summary>
        private BaseUnitList oFilterBaseUnitListCheck = new BaseUnitList();

        /// <summary>
        /// Check the assembly filter for particular base unit
        /// </summary>
        /// <param name="oBaseunit">BaseUnit</param>
        /// <returns>bool</returns>
        private bool CheckAssemblyFilterFromBaseUnit(BaseUnit oBaseunit)
        {
            //Clearing the List to use
            oFilterBaseUnitListCheck.Clear();

            //Add the base unit for furthur processing
            oFilterBaseUnitListCheck.Add(oBaseunit);

            bool blstatus = false;

            try
            {

                AdvancedHelperClass AdvaHelpClassNew = this.AdvaHelpClass;

                if (this.IsAssembliesCriteriaSet)
                {
                    // Scans every inherited assembly and matches its Name against the selected
                    // text with case-sensitive equality. Example: criterion "Frame" with inherited
                    // names "Glass" and "Frame" returns true. An exception from the lookup leaves
                    // the result false.
                    foreach (Assembly oNewAssembly in AdvaHelpClassNew.GetInheritedAssemblies(oBaseunit, true))
                    {
                        if (this.CurrentAssembliesCriteria == oNewAssembly.Name)
                        {
                            blstatus = true;
                        }
                    }
                }

            }
            catch
            {
            }

            return blstatus;
        }

        /// <summary>
        /// Check the Part filter for particular base unit
        /// </summary>
        /// <param name="oBaseunit">BaseUnit</param>
        /// <returns>bool</returns>
        private bool CheckPartCodesFromBaseUnit(BaseUnit oBaseunit)
        {
            //Clearing the Filter List for each base unit
            oFilterBaseUnitListCheck.Clear();

            //Add the base unit for furthur processing
            oFilterBaseUnitListCheck.Add(oBaseunit);

            bool blstatus = false;

            try
            {

                AdvancedHelperClass AdvaHelpClassNew = this.AdvaHelpClass;


                if (this.IsPartsCriteriaSet)
                {
                    // Matches the selected part name against each inherited part's Name. Any
                    // exception from the lookup leaves the result false, which excludes the unit.
                    foreach (Part oNewPart in AdvaHelpClassNew.GetInheritedAssemblyParts(oBaseunit, null, true))
                    {
                        if (this.CurrentPartsCriteria == oNewPart.Name)
                        {
                            blstatus = true;
                        }
                    }
                }

            }
            catch
            {
            }

            return blstatus;
        }

        /// <summary>
        /// Check the routed filter for particular base unit
        /// </summary>
        /// <param name="oBaseunit">BaseUnit</param>
        /// <returns>bool</returns>
        private bool CheckRoutedFilterFromBaseUnit(BaseUnit oBaseunit)
        {
            //Clearing the Filter List for each base unit
            oFilterBaseUnitListCheck.Clear();

            //Add the base unit for furthur processing
            oFilterBaseUnitListCheck.Add(oBaseunit);

            bool blstatus = false;

            try
            {

                AdvancedHelperClass AdvaHelpClassNew = this.AdvaHelpClass;


                if (this.IsRouteCodesCriteriaSet)
                {
                    // Compares routing codes by their Code rather than a name, matching how
                    // SetAvailableCriteria fills this combo.
                    foreach (RoutingCode oNewRoutingCode in AdvaHelpClassNew.GetInheritedAssemblyRoutingCodes(oBaseunit, null, true))
                    {
                        if (this.CurrentRouteCodesCriteria == oNewRoutingCode.Code)
                        {
                            blstatus = true;
                        }
                    }
                }

            }
            catch
            {
            }


            return blstatus;
        }

        /// <summary>
        /// check the part instruction filter from base unit
        /// </summary>
        /// <param name="oBaseunit">BaseUnit</param>
        /// <returns>bool</returns>
        private bool CheckPartInstructionFilterFromBaseUnit(BaseUnit oBaseunit)
        {
            //Clearing the Filter List for each base unit
            oFilterBaseUnitListCheck.Clear();

            //Add the base unit for furthur processing
            oFilterBaseUnitListCheck.Add(oBaseunit);

            bool blstatus = false;

            try
            {

                AdvancedHelperClass AdvaHelpClassNew = this.AdvaHelpClass;


                if (this.IsPartInstructionsCriteriaSet)
                {
                    // Matches the selected part instruction against each inherited part
                    // instruction's Name; any exception from the lookup leaves the result false.
                    foreach (Instruction oPartInsturction in AdvaHelpClassNew.GetInheritedPartInstructions(oBaseunit, null, null, true))
                    {
                        if (this.CurrentPartInstructionsCriteria == oPartInsturction.Name)
                        {
                            blstatus = true;
                        }
                    }
                }

            }
            catch
            {
            }


            return blstatus;
        }

        /// <summary>
        /// Check assembly instructions filter from base unit
        /// </summary>
        /// <param name="oBaseunit">BaseUnit</param>
        /// <returns>bool</returns>
        private bool CheckAssemblyInstructionFilterFromBaseUnit(BaseUnit oBaseunit)
        {
            //Clearing the Filter List for each base unit
            oFilterBaseUnitListCheck.Clear();

            //Add the base unit for furthur processing
            oFilterBaseUnitListCheck.Add(oBaseunit);

            bool blstatus = false;

            try
            {

                AdvancedHelperClass AdvaHelpClassNew = this.AdvaHelpClass;


                if (this.IsAssemblyInstructionsCriteriaSet)
                {
                    // Matches the selected assembly instruction against each inherited assembly
                    // instruction's Name. As with the other checks, an exception leaves the result
                    // false.
                    foreach (Instruction oAssemblyInstruction in AdvaHelpClassNew.GetInheritedAssemblyInstructions(oBaseunit, null, true))
                    {
                        if (this.CurrentAssemblyInstructionsCriteria == oAssemblyInstruction.Name)
                        {
                            blstatus = true;
                        }
                    }
                }

            }
            catch
            {
            }

            return blstatus;
        }

        #endregion



        #region Custom Event Handling

        public delegate void CurrentBaseUnitChangedHandler(object sender, EventArgs e);

        public delegate void UpdatedBaseUnitHandler(object sender, UpdatedBaseUnitEventArgs e);
        /// <summary>
        /// Returns bool so that subscribers can allow or block a removal; see OnRemovedBaseUnit.
        /// </summary>
        public delegate bool RemovedBaseUnitHandler(object sender,RemovedBaseUnitEventArgs e);
        public delegate void AddBaseUnitHandler(object sender,EventArgs e);

        #endregion

        #region Custom Event Parameters

        /// <summary>
        /// Carries the unit that EndEditing saved, read from the grid's current row.
        /// </summary>
        public class UpdatedBaseUnitEventArgs : EventArgs
        {
            private BaseUnit oUpdatedBaseUnit;

            public UpdatedBaseUnitEventArgs(BaseUnit NewUpdatedBaseUnit)
            {
                oUpdatedBaseUnit = NewUpdatedBaseUnit;
            }

            public BaseUnit UpdatedBaseUnit
            {
                get
                {
                    return oUpdatedBaseUnit;
                }
            }
        }

        /// <summary>
        /// Carries the unit proposed for removal to the handlers, which decide through their return
        /// value.
        /// </summary>
        public class RemovedBaseUnitEventArgs : EventArgs
        {
            private BaseUnit oRemovedBaseUnit;

            public RemovedBaseUnitEventArgs(BaseUnit NewRemovedBaseUnit)
            {
                oRemovedBaseUnit = NewRemovedBaseUnit;
            }

            public BaseUnit RemovedBaseUnit
            {
                get
                {
                    return oRemovedBaseUnit;
                }
            }

        }

        #endregion

        #region Custom Enumeration BaseUnitFilterableProperties
        #region Enum BaseUnitFilterableProperties
        /// <summary>
        /// Selects which property GetUniqueAvailableBaseUnitPropertyValues reads. It covers the six
        /// template criteria and the short description, but none of the advanced criteria.
        /// </summary>
        public enum BaseUnitFilterableProperties
        {
            Series,
            ProductType,
            Shape,
            ProductConfiguration,
            BaseProductType,
            SubUnitType,
            ShortDescription
        }
        #endregion

        #endregion


    }
}
