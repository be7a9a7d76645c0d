/*
 * Lets the user pick base units on one of three tabs (windows, wrappings, mulls) and turns the
 * picks into an assembly structure. The constructor tags each tab and its selector with the same
 * BaseUnitTypes value and maps that type to its selector in BaseUnitInformation. The Load handler
 * fills each selector from the helper, then hands all three selectors one shared set of criteria
 * lists. A selection change on any selector rebuilds oSelectedBaseUnits from the active tab alone,
 * and GenerateBaseBOMStructure and SelectedBaseUnits read that list.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.BOMGenerator.Logic;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;
using ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector;
using WeltaRiaEditor;
using TormeVex;

// Namespace Reference(s)
using System;

namespace ZALDETIA.BOMGenerator.GUI
{
    public partial class frmGridViewProperties : Form
    {
        // Private Variable(s)
        private AdvancedHelperClass AHC;
        /// <summary>
        /// Keyed by the same BaseUnitTypes values stored in the tab Tags, so the selected tab's Tag
        /// can be used directly as the lookup key.
        /// </summary>
        private Dictionary<BaseUnitTypes, BaseUnitMainFormInformation> BaseUnitInformation { get; set; }

        /// <summary>
        /// Starts empty, so closing with no selection gives an empty list and
        /// GenerateBaseBOMStructure returns an empty AssemblyList.
        /// </summary>
        private BaseUnitList oSelectedBaseUnits = new BaseUnitList();
        /// <summary>
        /// Set to false while Load fills a selector, so change events raised by that filling leave
        /// oSelectedBaseUnits alone.
        /// </summary>
        private bool UserSelectedBaseUnit = true;

        public frmGridViewProperties(AdvancedHelperClass helper, EditorAppObject appObject)
        {
            // Components(s)
            InitializeComponent();

            // Initialize the tabs
            tabWindows.Tag = BaseUnitTypes.Window;
            // Each tab's Tag must hold a BaseUnitTypes value because GetSelectedBaseUnits casts
            // the selected tab's Tag to that type.
            this.oWindowSelector.Tag = BaseUnitTypes.Window;

            tabWrappings.Tag = BaseUnitTypes.Wrapping;
            this.oWrappingSelector.Tag = BaseUnitTypes.Wrapping;

            tabMulls.Tag = BaseUnitTypes.Mull;
            this.oMullSelector.Tag = BaseUnitTypes.Mull;
            
            // Load indexes this dictionary with every type from
            // HelperRoutines.GetBaseUnitsImplementedInBOMGenerator, so a type missing here throws
            // KeyNotFoundException.
            this.BaseUnitInformation = new Dictionary<BaseUnitTypes, BaseUnitMainFormInformation>();
            this.BaseUnitInformation[BaseUnitTypes.Window] = new BaseUnitMainFormInformation(new BaseUnitList(), this.oWindowSelector);
            this.BaseUnitInformation[BaseUnitTypes.Wrapping] = new BaseUnitMainFormInformation(new BaseUnitList(), this.oWrappingSelector);
            this.BaseUnitInformation[BaseUnitTypes.Mull] = new BaseUnitMainFormInformation(new BaseUnitList(), this.oMullSelector);

            // Variable(s)
            AHC = helper;

            // Set the Icon on this form.
            if ((AHC != null) && (AHC.AppIcon != null))
                this.Icon = AHC.AppIcon;

            this.oWindowSelector.Initialize(appObject);
            this.oWrappingSelector.Initialize(appObject);
            this.oMullSelector.Initialize(appObject);
        }

        /// <summary>
        /// Reads the selector of the tab currently shown, not the one that raised the event, and
        /// clears first, so units picked on other tabs are dropped.
        /// </summary>
        private void GetSelectedBaseUnits()
        {
            this.oSelectedBaseUnits.Clear();
            BaseUnitTypes oType = (BaseUnitTypes)this.tabcBaseUnits.SelectedTab.Tag;
            
            foreach (BaseUnit oBu in this.BaseUnitInformation[oType].BaseUnitSelector.SelectedBaseUnits)
            {
                this.oSelectedBaseUnits.Add(oBu);
            }
        }

        /// <summary>
        /// Assemblies become the roots; each assembly's instructions and its parts, with the parts'
        /// instructions, are added to the entry fetched back from oReturn by ID.
        /// </summary>
        public AssemblyList GenerateBaseBOMStructure()
        {
            AssemblyList oReturn = new AssemblyList();
            foreach (BaseUnit oBU in this.oSelectedBaseUnits)
            {
                foreach (Assembly oAssm in oBU.AssignedAssemblies)
                {
                    oReturn.Add(oAssm, false);

                    foreach (Instruction oInstr in oAssm.AssignedInstructions)
                    {
                        oReturn[oAssm.ID].AssignedInstructions.Add(oInstr, false);
                    }

                    foreach (Part oPart in oAssm.AssignedParts)
                    {
                        oReturn[oAssm.ID].AssignedParts.Add(oPart, false);

                        foreach (Instruction oInstr in oPart.AssignedInstructions)
                        {
                            oReturn[oAssm.ID].AssignedParts[oPart.ID].AssignedInstructions.Add(oInstr, false);
                        }
                    }
                }
            }

            return oReturn;
        }

        public BaseUnitList SelectedBaseUnits
        {
            get { return this.oSelectedBaseUnits; }
        }

        /// <summary>
        /// Each list is fetched from the helper once and the same instances are passed to all three
        /// selectors.
        /// </summary>
        private void RefreshBaseUnitDataGrids()
        {
            AssemblyList oAssms = AHC.GetAllAssemblies();
            RoutingCodeList oRoutes = AHC.GetAllRoutingCodes();
            InstructionList oAssmInstr = AHC.GetAllAssemblyInstructions();
            PartList oParts = AHC.GetAllParts();
            InstructionList oPartInstr = AHC.GetAllPartInstructions();

            foreach (KeyValuePair<BaseUnitTypes, BaseUnitMainFormInformation> kvp in this.BaseUnitInformation)
            {
                kvp.Value.BaseUnitSelector.SetAvailableCriteria(oAssms, oRoutes, oAssmInstr, oParts, oPartInstr);
            }
        }

        /// <summary>
        /// Each selector's list must be filled before RefreshBaseUnitDataGrids sets the criteria
        /// for all of them.
        /// </summary>
        private void frmGridViewProperties_Load(object sender, EventArgs e)
        {
            foreach (BaseUnitTypes oType in HelperRoutines.GetBaseUnitsImplementedInBOMGenerator())
            {
                this.BaseUnitInformation[oType].BaseUnitList = this.AHC.GetAllBaseUnitsOfType(oType);

                // Cleared for the whole fill of this selector and restored at the end of each
                // pass.
                this.UserSelectedBaseUnit = false;

                BaseUnitSelector oSelector = this.BaseUnitInformation[oType].BaseUnitSelector;

                oSelector.AvailableBaseUnits.Clear();

                foreach (BaseUnit oBU in this.BaseUnitInformation[oType].BaseUnitList)
                {
                    oSelector.AvailableBaseUnits.Add(oBU);
                }

                oSelector.SetAvailableTemplates();
                oSelector.AdvaHelpClass = AHC;

                this.UserSelectedBaseUnit = true;
            }
            
            RefreshBaseUnitDataGrids();           
        }

        #region Form Event(s)
        /// <summary>
        /// After the base scaling, UIHelper applies the same factor to this form's controls.
        /// </summary>
        protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);

            UIHelper.ScaleRemainingControls(this, factor);
        }
                
        private void btnOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// All three selectors share this handler; changes made while Load fills a selector are
        /// skipped.
        /// </summary>
        private void BaseUnitSelector_CurrentBaseUnitChanged(object sender, EventArgs e)
        {
            if (this.UserSelectedBaseUnit)
                GetSelectedBaseUnits();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        #endregion Form Event(s)
    }
}
