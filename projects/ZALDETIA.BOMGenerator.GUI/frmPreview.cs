using ZALDETIA.BOMGenerator.Logic;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.BOMGenerator.GUI
{
    public partial class frmPreview : Form
    {
        #region Class Structures

        /// <summary>
        /// Holds what the form tracks for one base unit type: its current selection, its drop-down,
        /// the property the drop-down shows and the label of its root node in the tree.
        /// </summary>
        private class BaseUnitPreviewFormInformation
        {
            public BaseUnitPreviewFormInformation(BaseUnit SelectedBaseUnit, bool UserSelectedBaseUnitType, ComboBox BaseUnitDropDown, string DisplayMember, string RootName)
            {
                this.SelectedBaseUnit = SelectedBaseUnit;
                this.UserSelectedBaseUnitType = UserSelectedBaseUnitType;
                this.BaseUnitDropDown = BaseUnitDropDown;
                this.DisplayMember = DisplayMember;
                this.RootName = RootName;
            }

            public BaseUnit SelectedBaseUnit { get; set; }
            public bool UserSelectedBaseUnitType { get; set; }
            public ComboBox BaseUnitDropDown { get; set; }
            public string DisplayMember { get; set; }
            public string RootName { get; set; }
        }

        #endregion Class Structures

        #region Callable Variables

        private AdvancedHelperClass AHC;

        #endregion Callable Variables

        #region Private Variables

        /// <summary>
        /// Filled in the constructor with one entry per type. Any type returned by
        /// GetBaseUnitsImplementedInBOMGenerator must have an entry here, or the dictionary indexer
        /// throws.
        /// </summary>
        private Dictionary<BaseUnitTypes, BaseUnitPreviewFormInformation> BaseUnitInformation { get; set; }

        #endregion Private Variables

        #region Constructors/Destructors

        public frmPreview(AdvancedHelperClass NewAHC)
        {
            InitializeComponent();

            //specify the type of base unit for each control. These should be relatively static, so their
            //relationships aren't going to change.
            cbxWindowBaseUnits.Tag = BaseUnitTypes.BaseWindowUnit;
            // The three drop-downs share one SelectedIndexChanged handler. It reads this Tag back
            // to find the matching entry, so every drop-down wired to that handler needs a Tag.
            cbxWrappingBaseUnits.Tag = BaseUnitTypes.BaseWrappingUnit;
            cbxMullBaseUnits.Tag = BaseUnitTypes.BaseMullUnit;
            BaseUnitInformation = new Dictionary<BaseUnitTypes, BaseUnitPreviewFormInformation>();
            // Entries start with no selection and the flag set to true. The window list shows
            // LongDescription, while the other two show ShortDescription.
            BaseUnitInformation[BaseUnitTypes.BaseWindowUnit] = new BaseUnitPreviewFormInformation(null, true, cbxWindowBaseUnits, "LongDescription", "Window");
            BaseUnitInformation[BaseUnitTypes.BaseWrappingUnit] = new BaseUnitPreviewFormInformation(null, true, cbxWrappingBaseUnits, "ShortDescription", "Wrapping");
            BaseUnitInformation[BaseUnitTypes.BaseMullUnit] = new BaseUnitPreviewFormInformation(null, true, cbxMullBaseUnits, "ShortDescription", "Mull");

            AHC = NewAHC;
            if (AHC != null)
            {
                // The default form icon is kept unless the helper supplies one.
                if (AHC.AppIcon != null)
                    this.Icon = AHC.AppIcon;
            }
        }

        #endregion Constructors/Destructors

        #region Private Helper Functions

        /// <summary>
        /// Gets the master Assignment List structure for the base unit requested.
        /// </summary>
        /// <param name="SourceBaseUnit"></param>
        /// <returns></returns>
        private AssemblyList GetMasterAssignmentList(BaseUnit SourceBaseUnit)
        {
            // Each assembly from the helper is added, and then its instruction and part lists are
            // replaced with newly built ones. oMaster[oMaster.Count - 1] is always the assembly
            // just added.
            AssemblyList oMaster = new AssemblyList();

            //get a list of the assigned assemblies.
            foreach (Assembly oAssembly in AHC.GetAssignedAssemblies(SourceBaseUnit.ID))
            {
                //add the assembly to our new master list.
                oMaster.Add(oAssembly);

                //get a list of instructions assigned to the assembly we're on.
                oMaster[oMaster.Count - 1].AssignedInstructions = new InstructionList();
                foreach (Instruction oInstruction in AHC.GetAssignedAssemblyInstructions(SourceBaseUnit.ID, oAssembly.ID))
                {
                    //add the instruction to the collection.
                    oMaster[oMaster.Count - 1].AssignedInstructions.Add(oInstruction);
                }

                //get a list of the parts assigned to the assembly we're on.
                oMaster[oMaster.Count - 1].AssignedParts = new PartList();
                // Each part gets its own instruction list too, so the tree can show instructions
                // under a part as well as under an assembly.
                foreach (Part oPart in AHC.GetAssignedAssemblyParts(SourceBaseUnit.ID, oAssembly.ID))
                {
                    //add the part to the collection.
                    oMaster[oMaster.Count - 1].AssignedParts.Add(oPart);

                    //get a list of instructions assigned to the part.
                    oMaster[oMaster.Count - 1].AssignedParts[oMaster[oMaster.Count - 1].AssignedParts.Count - 1].AssignedInstructions = new InstructionList();
                    foreach (Instruction oInstruction in AHC.GetAssignedAssemblyPartInstructions(SourceBaseUnit.ID, oAssembly.ID, oPart.ID))
                    {
                        //add the instruction to the collection.
                        oMaster[oMaster.Count - 1].AssignedParts[oMaster[oMaster.Count - 1].AssignedParts.Count - 1].AssignedInstructions.Add(oInstruction);
                    }
                }
            }

            return oMaster;
        }

        private void ClearPreviewTree()
        {
            //clear all the elements of the preview tree.
            trvPreview.Nodes.Clear();
        }

        private void RefreshCompletePreviewTree()
        {
            //set each of the values to the latest values in case someone has changed
            //the value elsewhere in the software.
            foreach (BaseUnitTypes oType in HelperRoutines.GetBaseUnitsImplementedInBOMGenerator())
            {
                // The selected unit is fetched again on every refresh so that changes made
                // elsewhere show up here.
                BaseUnitPreviewFormInformation RefreshObject = BaseUnitInformation[oType];

                //make sure they've actually pulled down one of the values. If there are no values
                //or they didn't pull it down, we don't want to try and grab that value as it won't exist.
                if (RefreshObject.BaseUnitDropDown.SelectedIndex >= 0)
                {
                    // SelectedValue is the unit's ID because ValueMember is set to "ID" during
                    // Load.
                    RefreshObject.SelectedBaseUnit = AHC.GetBaseUnit(RefreshObject.BaseUnitDropDown.SelectedValue.ToString());
                }
            }

            // Clearing first keeps the root nodes from piling up, one set per refresh.
            ClearPreviewTree();

            //refresh the preview tree for each of the base units, assuming they exist.
            foreach (BaseUnitTypes oType in HelperRoutines.GetBaseUnitsImplementedInBOMGenerator())
            {
                // A type with nothing selected keeps a null unit and gets no root node.
                BaseUnit oUnit = BaseUnitInformation[oType].SelectedBaseUnit;
                if (oUnit != null)
                    RefreshPreviewTree(GetMasterAssignmentList(oUnit), BaseUnitInformation[oType].RootName);
            }
        }

        private void RefreshPreviewTree(AssemblyList oAssignedAssemblies, string NewRootName)
        {
            //the root node.
            TreeNode oRoot = new TreeNode(NewRootName);

            // An empty assembly list still adds a root node, with no children.
            foreach (Assembly oAssignedAssembly in oAssignedAssemblies)
            {
                //add the assembly.
                oRoot.Nodes.Add(oAssignedAssembly.ID, oAssignedAssembly.Name);

                //add a dummy node to hold the Instructions node.
                oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes.Add("Instructions", "*Instructions*");

                //add in the instructions.
                foreach (Instruction oAssignedInstruction in oAssignedAssembly.AssignedInstructions)
                {
                    // Nodes[0] works only because the Instructions node is added before the Parts
                    // node. The Parts node is then Nodes[1].
                    oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes[0].Nodes.Add(oAssignedInstruction.ID, oAssignedInstruction.Name);
                }

                //add a dummy node to hold the Part node.
                oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes.Add("Parts", "*Parts*");

                //add in the parts.
                foreach (Part oAssignedPart in oAssignedAssembly.AssignedParts)
                {
                    oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes[1].Nodes.Add(oAssignedPart.ID, oAssignedPart.Name);

                    //add a dummy node to hold the Part Instructions node.
                    oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes[1].Nodes[oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes[1].Nodes.Count - 1].Nodes.Add("PartInstructions", "*Part Instructions*");

                    foreach (Instruction oAssignedInstruction in oAssignedPart.AssignedInstructions)
                    {
                        // Nodes[0] of the part node is the "PartInstructions" holder. Its name
                        // differs from "Instructions", so Expand All Instructions does not open
                        // it.
                        oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes[1].Nodes[oRoot.Nodes[oRoot.Nodes.Count - 1].Nodes[1].Nodes.Count - 1].Nodes[0].Nodes.Add(oAssignedInstruction.ID, oAssignedInstruction.Name);
                    }
                }
            }

            //pass it on to be added to the tree view.
            trvPreview.Nodes.Add(oRoot);
        }

        /// <summary>
        /// Expands the passed in node and all its parents.
        /// </summary>
        /// <remarks>
        /// This works recursively.
        /// </remarks>
        /// <param name="CurrentNode">Current node being evaluated.</param>
        private void ExpandNodeToRoot(TreeNode CurrentNode)
        {
            //expand the entered node.
            CurrentNode.Expand();

            //if the parent exists, expand that one too.
            if (HelperRoutines.ObjectExists(CurrentNode.Parent))
                ExpandNodeToRoot(CurrentNode.Parent);
        }

        private void ExpandAllNodesInPreviewTree()
        {
            trvPreview.ExpandAll();
        }

        private void CollapseAllNodesInPreviewTree()
        {
            trvPreview.CollapseAll();
        }

        private void ExpandAllInstructionNodesInPreviewTree()
        {
            //for each root node, call the children to be analyzed.
            foreach (TreeNode oRootNode in trvPreview.Nodes)
            {
                //if this node contains instructions, it gets expanded.
                if (oRootNode.Name == "Instructions")
                    ExpandNodeToRoot(oRootNode);

                //cycle through all its children nodes.
                ExpandAllInstructionNodes(oRootNode);
            }
        }

        private void ExpandAllInstructionNodes(TreeNode CurrentNode)
        {
            // Matches on the node key "Instructions" set in RefreshPreviewTree. Renaming that key
            // breaks this button.
            foreach (TreeNode oChildNode in CurrentNode.Nodes)
            {
                //if this node contains instructions, it gets expanded.
                if (oChildNode.Name == "Instructions")
                    ExpandNodeToRoot(oChildNode);

                //for each child node, call it again to check for its children.
                ExpandAllInstructionNodes(oChildNode);
            }
        }

        private void ExpandAllPartNodesInPreviewTree()
        {
            //for each root node, call the children to be analyzed.
            foreach (TreeNode oRootNode in trvPreview.Nodes)
            {
                //if this node contains information about Parts, it gets expanded.
                if (oRootNode.Name == "Parts")
                    ExpandNodeToRoot(oRootNode);

                //cycle through all its children nodes.
                ExpandAllPartNodes(oRootNode);
            }
        }

        private void ExpandAllPartNodes(TreeNode CurrentNode)
        {
            // Matches on the node key "Parts" set in RefreshPreviewTree.
            foreach (TreeNode oChildNode in CurrentNode.Nodes)
            {
                //if this node contains information about Parts, it gets expanded.
                if (oChildNode.Name == "Parts")
                    ExpandNodeToRoot(oChildNode);

                //for each child node, call it again to check for its children.
                ExpandAllPartNodes(oChildNode);
            }
        }

        #endregion Private helper functions

        #region Button event handlers

        private void frmPreview_Load(object sender, EventArgs e)
        {
            //Load in all the three available dropdown boxes that include units that can be
            //previewed in this BOM Generator.
            foreach (BaseUnitTypes oType in HelperRoutines.GetBaseUnitsImplementedInBOMGenerator())
            {
                BaseUnitPreviewFormInformation ControlInformation = BaseUnitInformation[oType];
                ComboBox oBaseUnitDropDown = ControlInformation.BaseUnitDropDown;

                //set up the comboboxes.
                oBaseUnitDropDown.DisplayMember = ControlInformation.DisplayMember;
                // "ID" is read back as SelectedValue in RefreshCompletePreviewTree.
                oBaseUnitDropDown.ValueMember = "ID";

                //assign values in the comboboxes.
                BaseUnitList oBaseUnits = AHC.GetAllBaseUnitsOfType(oType);

                //set a flag so we can identify if the user did this or it was done internally through code.
                ControlInformation.UserSelectedBaseUnitType = false;

                // Clearing the old binding first makes the combo box bind to the new list from
                // scratch.
                oBaseUnitDropDown.DataSource = null;
                oBaseUnitDropDown.DataSource = oBaseUnits;

                //reset the flag so we know the user took the next action.
                ControlInformation.UserSelectedBaseUnitType = true;
            }

            RefreshCompletePreviewTree();
        }

        private void BaseUnitDropDown_SelectedIndexChanged(object sender, EventArgs e)
        {
            BaseUnitTypes oBaseUnitType = (BaseUnitTypes)((Control)sender).Tag;
            // Refreshes only for selections made by the user, not for changes raised while Load
            // binds the lists.
            if (BaseUnitInformation[oBaseUnitType].UserSelectedBaseUnitType)
                RefreshCompletePreviewTree();
        }

        private void btnExpandAll_Click(object sender, EventArgs e)
        {
            ExpandAllNodesInPreviewTree();
        }

        private void btnCollapseAll_Click(object sender, EventArgs e)
        {
            CollapseAllNodesInPreviewTree();
        }

        private void btnExpandAllInstructions_Click(object sender, EventArgs e)
        {
            //collapse all nodes, then expand all the nodes containing instructions.
            CollapseAllNodesInPreviewTree();
            // Collapsing first leaves only the instruction branches and their ancestors open.
            ExpandAllInstructionNodesInPreviewTree();
        }
        
        private void btnExpandAllParts_Click(object sender, EventArgs e)
        {
            //collapse all nodes, then expand all the nodes containing parts.
            CollapseAllNodesInPreviewTree();
            // Collapsing first leaves only the part branches and their ancestors open.
            ExpandAllPartNodesInPreviewTree();
        }

        #endregion Button event handlers

    }
}
