/*
 * Shows assemblies against products in a read-only grid. The left-hand rows list each assembly
 * with its instructions, routing codes, parts and part instructions, and each product gets a
 * column whose cells show whether, and with which rule texts, that product is assigned the row's
 * item. RefreshMainGrid discards the grid and rebuilds it in two passes. The first lays out
 * columns and rows from the assembly list; the second fills and colours the product cells from
 * each product's own assigned assemblies. Setting Products or Assemblies, or loading the control,
 * triggers a full rebuild, moved to the UI thread when needed, and the hidden row-type and item-ID
 * columns plus the top-to-bottom row order are what the fill pass and the parent-lookup helpers
 * depend on.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;
using ZALDETIA.BOMGenerator.Logic.Data;
using WeltaRiaEditor;

namespace ZALDETIA.BOMGenerator.GUI
{
    public partial class GridOverview : UserControl
    {
        /// <summary>
        /// Lets RefreshMainGrid pass itself to Invoke when it is called from a thread other than
        /// the one that owns the grid.
        /// </summary>
        private delegate void RefreshMainGridDelegate();
        /// <summary>
        /// Template handed to every column the rebuild creates, so all cells, fixed and product
        /// alike, are text box cells.
        /// </summary>
        private DataGridViewCell oGeneralCellTemplate = null;
        /// <summary>
        /// Background of the assembly-name column (index 2) in body rows.
        /// </summary>
        private DataGridViewCellStyle oAssemblyColumnStyle = null;
        /// <summary>
        /// Shared by columns 3 and 4 in body rows, which hold assembly children and part
        /// instructions.
        /// </summary>
        private DataGridViewCellStyle oAssemblyInstructionColumnStyle = null;
        /// <summary>
        /// Background of the product description cells in row 0.
        /// </summary>
        private DataGridViewCellStyle oProductRowStyle = null;
        /// <summary>
        /// Marks a product cell whose product is assigned the row's item; the same instance is
        /// given to every such cell.
        /// </summary>
        private DataGridViewCellStyle oAssignedStyle = null;

        /// <summary>
        /// Each product becomes one column from index 5 on, in list order. The list starts empty,
        /// so a load before assignment shows only the fixed columns.
        /// </summary>
        private BaseUnitList oProducts = new BaseUnitList();
        /// <summary>
        /// Drives the row layout only; whether a product cell counts as assigned is decided from
        /// that product's own AssignedAssemblies, not from this list.
        /// </summary>
        private AssemblyList oAssemblies = new AssemblyList();

        /// <summary>
        /// Raised only through OnGridCellDoubleClicked.
        /// </summary>
        public event GridCellDoubleClickedHandler GridCellDoubleClicked;
        /// <summary>
        /// The null-conditional invoke makes raising with no subscribers do nothing; a derived
        /// control can override this to act before or instead of raising.
        /// </summary>
        protected virtual void OnGridCellDoubleClicked(GridCellDoubleClickedEventArgs e)
        {
            GridCellDoubleClicked?.Invoke(this, e);
        }

        /// <summary>
        /// InitializeComponent must run first because it creates dgvMainGrid; the styles built
        /// afterwards are the only state RefreshMainGrid needs besides the two lists.
        /// </summary>
        public GridOverview()
        {
            InitializeComponent();

            //oAssemblyColumnStyle
            oGeneralCellTemplate = new DataGridViewTextBoxCell();
            // Styles are built once and reused on every rebuild, so changing one here recolours
            // all later refreshes.
            oAssemblyColumnStyle = new DataGridViewCellStyle();
            oAssemblyColumnStyle.BackColor = Color.LightGreen;

            oAssemblyInstructionColumnStyle = new DataGridViewCellStyle();
            oAssemblyInstructionColumnStyle.BackColor = Color.Tan;

            oProductRowStyle = new DataGridViewCellStyle();
            oProductRowStyle.BackColor = Color.Orange;

            oAssignedStyle = new DataGridViewCellStyle();
            oAssignedStyle.BackColor = Color.LightGray;
        }

        /// <summary>
        /// Rebuilds the whole grid from oProducts and oAssemblies; earlier rows, columns, values
        /// and styles are thrown away, so nothing typed or set on cells survives a refresh.
        /// </summary>
        public void RefreshMainGrid()
        {
            // Off the UI thread the method reruns itself through Invoke, which blocks until the
            // rebuild on the owning thread finishes; the return keeps the calling thread from
            // touching the grid as well.
            if (this.dgvMainGrid.InvokeRequired)
            {
                RefreshMainGridDelegate d = new RefreshMainGridDelegate(RefreshMainGrid);
                this.Invoke(d);
                return;
            }
            try
            {
                //first build the columns
                //Clear all Columns and Rows
                this.dgvMainGrid.Rows.Clear();
                // Rows go first and columns second, leaving the grid empty before the new column
                // set is added.
                this.dgvMainGrid.Columns.Clear();

                DataGridViewColumn oCol = null;

                oCol = new DataGridViewColumn(oGeneralCellTemplate);
                // Column 0 holds the row tag ("Assembly", "PartsLabel", "AssemblyPart" and so on)
                // that the fill pass and GetDataGridRowType switch on.
                oCol.Name = "colmRowType";
                oCol.Visible = false;
                this.dgvMainGrid.Columns.Add(oCol);
                
                oCol = new DataGridViewColumn(oGeneralCellTemplate);
                // Column 1 holds the ID of the assembly, instruction, routing code or part on the
                // row, used as the key into the products' assigned collections.
                oCol.Name = "colmItemID";
                oCol.Visible = false;
                this.dgvMainGrid.Columns.Add(oCol);

                // Column 2 shows assembly names.
                oCol = new DataGridViewColumn(oGeneralCellTemplate);
                oCol.Name = "colmAssemblies";
                this.dgvMainGrid.Columns.Add(oCol);

                // Column 3 shows section labels and the names of assembly instructions, routing
                // codes and parts.
                oCol = new DataGridViewColumn(oGeneralCellTemplate);
                oCol.Name = "colmAssemblyInstructions";
                this.dgvMainGrid.Columns.Add(oCol);

                // Column 4 shows part instruction names, one column to the right of their part.
                oCol = new DataGridViewColumn(oGeneralCellTemplate);
                oCol.Name = "colmPartInstructions";
                this.dgvMainGrid.Columns.Add(oCol);


                // Freezing column 4 also freezes every column to its left, so the five fixed
                // columns stay in view while the product columns scroll sideways.
                this.dgvMainGrid.Columns[this.dgvMainGrid.Columns.Count - 1].Frozen = true;

                
                //add proudct columns
                foreach(BaseUnit oCurrUnit in this.oProducts)
                {
                    // Product columns carry no name and are reached only by index; index minus 5
                    // is the product's position in oProducts, which the fill pass depends on.
                    oCol = new DataGridViewColumn(oGeneralCellTemplate);
                    oCol.MinimumWidth = 200;
                    oCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
                    // Top alignment and wrapping let the multi-line descriptions and rule lists
                    // show in full, since rows auto-size to all cells.
                    oCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopCenter;
                    oCol.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
                    this.dgvMainGrid.Columns.Add(oCol);
                }

                DataGridViewRow oRow = null;
                // Row 0 will hold each product's description and row 1 its ID; neither row ever
                // gets a row-type value.
                oRow = new DataGridViewRow();
                this.dgvMainGrid.Rows.Add(oRow);
                oRow = new DataGridViewRow();
                this.dgvMainGrid.Rows.Add(oRow);
                // Freezing row 1 keeps rows 0 and 1 at the top during vertical scrolling; row 1 is
                // hidden later, leaving the description row as the visible header.
                this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Frozen = true;



                // Rows are written in a fixed nesting order: each assembly row is followed by its
                // instructions, routing codes and parts, and each part row by its own
                // instructions. Example: an assembly with one instruction, no routing codes and
                // one part with two instructions yields Assembly, InstructionsLabel,
                // AssemblyInstruction, PartsLabel, AssemblyPart, PartInstruction, PartInstruction,
                // which is seven rows.
                foreach(Assembly oCurrAssembly in this.oAssemblies)
                {
                    oRow = new DataGridViewRow();
                     this.dgvMainGrid.Rows.Add(oRow);
                    // Each body row is addressed as Rows.Count - 1, the row just added.
                    this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count-1].Cells["colmRowType"].Value = "Assembly";
                    this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmItemID"].Value = oCurrAssembly.ID;
                    this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblies"].Value = oCurrAssembly.Name;
                    // A label row is written only when its section has entries, so an assembly
                    // with no children takes a single row.
                    if(oCurrAssembly.AssignedInstructions.Count > 0)
                    {
                        oRow = new DataGridViewRow();
                        this.dgvMainGrid.Rows.Add(oRow);
                        this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "InstructionsLabel";
                        this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblyInstructions"].Value = "**Instructions**";
                        // Instruction rows follow their label directly, which lets the fill pass
                        // take their parent from the last Assembly row seen.
                        foreach(Instruction oCurrInstruction in oCurrAssembly.AssignedInstructions)
                        {
                            oRow = new DataGridViewRow();
                            this.dgvMainGrid.Rows.Add(oRow);
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "AssemblyInstruction";
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmItemID"].Value = oCurrInstruction.ID;
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblyInstructions"].Value = oCurrInstruction.Name;
                        }
                    }

                    // Routing codes get their own label and rows in the same column 3 as
                    // instructions.
                    if (oCurrAssembly.AssignedRoutingCodes.Count > 0)
                    {
                        oRow = new DataGridViewRow();
                        this.dgvMainGrid.Rows.Add(oRow);
                        this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "RoutingCodesLabel";
                        this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblyInstructions"].Value = "**Routing Codes**";
                        foreach (RoutingCode oCurrRoutingCode in oCurrAssembly.AssignedRoutingCodes)
                        {
                            oRow = new DataGridViewRow();
                            this.dgvMainGrid.Rows.Add(oRow);
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "RoutingCode";
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmItemID"].Value = oCurrRoutingCode.ID;
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblyInstructions"].Value = oCurrRoutingCode.Code;
                        }
                    }




                    // Parts come last under the assembly, after instructions and routing codes.
                    if (oCurrAssembly.AssignedParts.Count > 0)
                    {
                        oRow = new DataGridViewRow();
                        this.dgvMainGrid.Rows.Add(oRow);
                        this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "PartsLabel";
                        this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblyInstructions"].Value = "**Parts**";

                        foreach (Part oCurrPart in oCurrAssembly.AssignedParts)
                        {
                            oRow = new DataGridViewRow();
                            this.dgvMainGrid.Rows.Add(oRow);
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "AssemblyPart";
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmItemID"].Value = oCurrPart.ID;
                            this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmAssemblyInstructions"].Value = oCurrPart.Name;
                            // Part instructions have no label row; they sit directly under their
                            // part, in column 4 rather than column 3.
                            if(oCurrPart.AssignedInstructions.Count > 0)
                            {
                                foreach(Instruction oCurrInstruction in oCurrPart.AssignedInstructions)
                                {
                                    oRow = new DataGridViewRow();
                                    this.dgvMainGrid.Rows.Add(oRow);
                                    // Tagged PartInstruction so the fill pass checks them against
                                    // the part recorded in strParentPartID.
                                    this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmRowType"].Value = "PartInstruction";
                                    this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmItemID"].Value = oCurrInstruction.ID;
                                    this.dgvMainGrid.Rows[this.dgvMainGrid.Rows.Count - 1].Cells["colmPartInstructions"].Value = oCurrInstruction.Name;                                    
                                }
                            }
                        }
                    }
                }








                // These carry the latest Assembly and AssemblyPart IDs from row to row, and later
                // child rows read them; that is valid only because the layout pass put every child
                // below its parent. They are set only inside product columns, so with no products
                // they stay empty and are never read.
                string strParentID = "";
                string strParentPartID = "";
                // Rows form the outer loop and columns the inner one, so the parent IDs set on a
                // row hold for every product column of the rows after it.
                for (int iRows = 0 ; iRows < this.dgvMainGrid.Rows.Count ; iRows++)
                {
                    for(int iCols = 0 ; iCols < this.dgvMainGrid.Columns.Count ; iCols++)
                    {
                        // Stays null when no style applies; the cell then keeps the grid's default
                        // look.
                        DataGridViewCellStyle oCurrStyle = null;
                        // Columns 0 to 4 are the fixed ones; each column from 5 on maps to
                        // oProducts[iCols - 5].
                        if(iCols > 4)
                        {
                            if (iRows == 0)
                            {
                                //Notes
                                oCurrStyle = this.oProductRowStyle;
                                // Seven product fields joined by CRLF; wrapping and AllCells row
                                // sizing let row 0 grow to show every line.
                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.oProducts[iCols - 5].ShortDescription+"\r\n"
                                    + this.oProducts[iCols - 5].Series + "\r\n" 
                                    + this.oProducts[iCols - 5].ProductType + "\r\n"
                                    + this.oProducts[iCols - 5].Shape + "\r\n" 
                                    + this.oProducts[iCols - 5].ProductConfiguration + "\r\n"
                                    + this.oProducts[iCols - 5].BaseProductType + "\r\n"
                                    + this.oProducts[iCols - 5].SubUnitType;
                            }
                            else if (iRows == 1)
                            {
                                // Product IDs are kept in hidden row 1; Visible is set false once
                                // per product column with the same result each time.
                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.oProducts[iCols - 5].ID;
                                this.dgvMainGrid.Rows[iRows].Visible = false;
                            }
                            else if (iRows > 1)
                            {
                                // Only rows from index 2 reach here, and all of them carry a row
                                // type; label rows match no case and stay blank and unstyled in
                                // product columns.
                                string strRowType = this.dgvMainGrid.Rows[iRows].Cells["colmRowType"].Value.ToString();
                                switch (strRowType)
                                {
                                    case "Assembly":
                                        // Recorded for every product column whether or not the
                                        // product has the assembly, so the child rows that follow
                                        // always know their assembly.
                                        strParentID = this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString();
                                        // The lookup is by ID in the product's own
                                        // AssignedAssemblies, so an assembly not assigned to this
                                        // product leaves the cell blank with the default style.
                                        if (this.oProducts[iCols - 5].AssignedAssemblies.Contains(strParentID))
                                        {
                                            // Rule texts are read from the product's copy of the
                                            // assembly, not from the matching entry in
                                            // oAssemblies.
                                            Assembly oTempAssembly = this.oProducts[iCols - 5].AssignedAssemblies[strParentID];
                                            oCurrStyle = oAssignedStyle;
                                            if (oTempAssembly.UserData != null)
                                            {
                                                // UserData must be a Dictionary<BOMRuleCategories,
                                                // string[]> holding the AssemblyExclusion key; any
                                                // other type fails the cast, and a missing key makes
                                                // the dictionary indexer throw KeyNotFoundException.
                                                Dictionary<BOMRuleCategories, string[]> oUserDataRules = (Dictionary<BOMRuleCategories, string[]>)oTempAssembly.UserData;
                                                string[] strRules = null;
                                                strRules = oUserDataRules[BOMRuleCategories.AssemblyExclusion];
                                                // A section is written only for a non-empty rule
                                                // list. Example: rules "A" and "B" on an empty cell
                                                // produce the header line, a blank line, "+ A" and
                                                // "+ B", each line ending in CRLF.
                                                if(strRules.Length > 0)
                                                {
                                                    // Cells of newly added rows start null, so the
                                                    // append branch matters only when an earlier section
                                                    // already wrote into this cell; every category below
                                                    // follows the same pattern.
                                                    if(this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Assembly Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Assembly Exclusion Assignment Descriptions--\r\n";
                                                    }                                                    
                                                    // The extra CRLF leaves a blank line between the
                                                    // header and the first rule.
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {                                                       
                                                        // Each rule becomes its own "+ " line in the order
                                                        // the array holds it.
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }

                                                }
                                            }

                                            // An assigned item with no rule text shows "xx", so
                                            // every assigned cell carries text as well as the gray
                                            // background.
                                            if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value == null || this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString().Length <= 0)
                                            {
                                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "xx"; 
                                            }
                                        }
                                        break;
                                    case "AssemblyInstruction":
                                        // Both the parent assembly, found through strParentID, and
                                        // this instruction's ID inside the product's copy of that
                                        // assembly must match.
                                        if (this.oProducts[iCols - 5].AssignedAssemblies.Contains(strParentID) &&
                                            this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedInstructions.Contains(this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()))
                                        {
                                            // The row's item ID is the key into the assembly's
                                            // AssignedInstructions, just as it was for the
                                            // Contains check above.
                                            Instruction oTempInstruction = this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedInstructions[this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()];
                                            oCurrStyle = oAssignedStyle;
                                            if (oTempInstruction.UserData != null)
                                            {
                                                //2 - Rules: Exclusion
                                                //6 - Rules: Value
                                                Dictionary<BOMRuleCategories, string[]> oUserDataRules = (Dictionary<BOMRuleCategories, string[]>)oTempInstruction.UserData;
                                                string[] strRules = null;

                                                // An assembly instruction reads the
                                                // AssemblyInstructionExclusion and AssemblyInstructionValue keys,
                                                // not the assembly keys, so its UserData needs both
                                                // of them.
                                                strRules = oUserDataRules[BOMRuleCategories.AssemblyInstructionExclusion];
                                                // When both kinds are present, exclusion text comes
                                                // before value text in the cell.
                                                if (strRules.Length > 0)
                                                {

                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Assembly Instruction Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Assembly Instruction Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }

                                                // Appends after any exclusion section, so the
                                                // non-null branch is taken whenever exclusion rules
                                                // were written.
                                                strRules = oUserDataRules[BOMRuleCategories.AssemblyInstructionValue];
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Assembly Instruction Value Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Assembly Instruction Value Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }

                                            }

                                            if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value == null || this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString().Length <= 0)
                                            {
                                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "xx";
                                            }
                                        }
                                        break;
                                    case "RoutingCode":
                                        // The routing code must be in the product's copy of the
                                        // parent assembly; routing codes show exclusion rules
                                        // only.
                                        if (this.oProducts[iCols - 5].AssignedAssemblies.Contains(strParentID) &&
                                            this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedRoutingCodes.Contains(this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()))
                                        {
                                            RoutingCode oTempRoutingCode = this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedRoutingCodes[this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()];
                                            oCurrStyle = oAssignedStyle;
                                            if (oTempRoutingCode.UserData != null)
                                            {
                                                Dictionary<BOMRuleCategories, string[]> oUserDataRules = (Dictionary<BOMRuleCategories, string[]>)oTempRoutingCode.UserData;
                                                string[] strRules = null;
                                                // The RoutingCodeExclusion key must exist in
                                                // UserData, or the indexer throws.
                                                strRules = oUserDataRules[BOMRuleCategories.RoutingCodeExclusion];
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Routing Code Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Routing Code Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {  
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                    
                                                }
                                            }
                                            // As for the other row types, an assigned routing code
                                            // with no rule text shows "xx".
                                            if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value == null || this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString().Length <= 0)
                                            {
                                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "xx";
                                            }
                                        }
                                        break;

                                    case "AssemblyPart":
                                        // Set before the assignment check, so the part's
                                        // instruction rows still resolve this part when the
                                        // product lacks it; their own check then fails and leaves
                                        // them blank.
                                        strParentPartID = this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString();
                                        // Both the parent assembly and this part must be assigned
                                        // to the product for the cell to count as assigned.
                                        if (this.oProducts[iCols - 5].AssignedAssemblies.Contains(strParentID) && this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedParts.Contains(this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()))
                                        {
                                            Part oTempPart = this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedParts[this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()];
                                            oCurrStyle = oAssignedStyle;
                                            if (oTempPart.UserData != null)
                                            {
                                                //3 - Rules: Exclusion
                                                //7 - Rules: Value
                                                Dictionary<BOMRuleCategories, string[]> oUserDataRules = (Dictionary<BOMRuleCategories, string[]>)oTempPart.UserData;
                                                string[] strRules = null;
                                                // A part cell can stack up to four sections, in this
                                                // order: exclusion, part ID (read from the PartCode
                                                // key), value and warehouse location. All four keys
                                                // must exist in UserData.
                                                strRules = oUserDataRules[BOMRuleCategories.PartExclusion];                                                
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Part Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Part Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }                                                    
                                                }

                                                // The section header says "Part ID" while the key
                                                // read is PartCode.
                                                strRules = oUserDataRules[BOMRuleCategories.PartCode];
                                                if(strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Part ID Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Part ID Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }

                                                strRules = oUserDataRules[BOMRuleCategories.PartValue];
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Part Value Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Part Value Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }

                                                // The warehouse location section is the last one a
                                                // part cell can hold.
                                                strRules = oUserDataRules[BOMRuleCategories.PartWarehouseLocation];
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Part Warehouse Location Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Part Warehouse Location Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }
                                            }
                                            // A part assigned with no rule text in any of the four
                                            // categories shows "xx".
                                            if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value == null || this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString().Length <= 0)
                                            {
                                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "xx";
                                            }
                                        }
                                        break;
                                    case "PartInstruction":
                                        // Three levels must match: the assembly via strParentID,
                                        // the part via strParentPartID, then this instruction's ID
                                        // among that part's instructions.
                                        if (this.oProducts[iCols - 5].AssignedAssemblies.Contains(strParentID) && this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedParts.Contains(strParentPartID)
                                            && this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedParts[strParentPartID].AssignedInstructions.Contains(this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()))
                                        {
                                            Instruction oTempInstruction = this.oProducts[iCols - 5].AssignedAssemblies[strParentID].AssignedParts[strParentPartID].AssignedInstructions[this.dgvMainGrid.Rows[iRows].Cells["colmItemID"].Value.ToString()];
                                            oCurrStyle = oAssignedStyle;
                                            if (oTempInstruction.UserData != null)
                                            {
                                                //4 - Rules: Exclusion
                                                //9 - Rules: Value
                                                Dictionary<BOMRuleCategories, string[]> oUserDataRules = (Dictionary<BOMRuleCategories, string[]>)oTempInstruction.UserData;
                                                string[] strRules = null;
                                                // Needs the PartInstructionExclusion key, and the
                                                // PartInstructionValue key below, in UserData.
                                                strRules = oUserDataRules[BOMRuleCategories.PartInstructionExclusion];
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Part Instruction Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Part Instruction Exclusion Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }

                                                strRules = oUserDataRules[BOMRuleCategories.PartInstructionValue];
                                                if (strRules.Length > 0)
                                                {
                                                    if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value != null)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString() + "--Part Instruction Value Assignment Descriptions--\r\n";
                                                    }
                                                    else
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "--Part Instruction Value Assignment Descriptions--\r\n";
                                                    }
                                                    this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "\r\n";
                                                    foreach (string strCurrRule in strRules)
                                                    {
                                                        this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = this.dgvMainGrid.Rows[iRows].Cells[iCols].Value?.ToString() + "+ " + strCurrRule + "\r\n";
                                                    }
                                                }

                                            }
                                            // An assigned part instruction with no rule text shows
                                            // "xx".
                                            if (this.dgvMainGrid.Rows[iRows].Cells[iCols].Value == null || this.dgvMainGrid.Rows[iRows].Cells[iCols].Value.ToString().Length <= 0)
                                            {
                                                this.dgvMainGrid.Rows[iRows].Cells[iCols].Value = "xx";
                                            }
                                        }
                                        break;
                                }
                            }
                        }
                        else if(iRows > 1)
                        {                            
                            // Column 2 gets the assembly style and columns 3 and 4 share the
                            // instruction style; columns 0 and 1 are hidden and get none.
                            switch(iCols)
                            {
                                case 2:
                                    oCurrStyle = this.oAssemblyColumnStyle;
                                    break;
                                case 3:
                                    oCurrStyle = this.oAssemblyInstructionColumnStyle;
                                    break;
                                case 4:
                                    oCurrStyle = this.oAssemblyInstructionColumnStyle;
                                    break;
                            }
                        }
                        else
                        {
                            // The two header rows in the fixed columns get a clone, so turning it
                            // black leaves the grid's DefaultCellStyle unchanged; each such cell
                            // gets its own clone.
                            oCurrStyle = this.dgvMainGrid.DefaultCellStyle.Clone();
                            oCurrStyle.BackColor = Color.Black;
                        }
                        // A null style leaves the cell's existing style in place, which covers
                        // label rows in product columns and columns 0 and 1 in body rows.
                        if(oCurrStyle != null)
                        {
                            this.dgvMainGrid.Rows[iRows].Cells[iCols].Style = oCurrStyle;
                        }                        
                    }
                }
            }
            catch (Exception oEx)
            {
                // Exceptions from the rebuild reach the caller, and the grid may be left half
                // built since it was cleared first.
                throw oEx;
            }
           
        }

        private void UpdateAssignments()
        {
        }
        
        /// <summary>
        /// Reads the hidden row tag; rows 0 and 1 never get one, so callers must pass a body row
        /// index of 2 or more.
        /// </summary>
        private string GetDataGridRowType(int SourceRowIndex)
        {
            return this.dgvMainGrid.Rows[SourceRowIndex].Cells["colmRowType"].Value.ToString();
        }
        /// <summary>
        /// Returns the hidden item ID; label rows have none, so they should not be passed here.
        /// </summary>
        private string GetDataGridRowItemID(int SourceRowIndex)
        {
            return this.dgvMainGrid.Rows[SourceRowIndex].Cells["colmItemID"].Value.ToString();
        }
        /// <summary>
        /// Returns the ID of the assembly a row belongs to. For Assembly rows it is the row's own
        /// ID; for AssemblyInstruction, AssemblyPart and PartInstruction rows it comes from the
        /// nearest Assembly row above. Any other type, such as RoutingCode or a label row, gives
        /// "".
        /// </summary>
        private string GetParentAssemblyIDFromDataGrid(int SourceRowIndex)
        {
            string strReturn = "";
            string SourceAssemblyRowType = GetDataGridRowType(SourceRowIndex);
            switch (SourceAssemblyRowType)
            {
                case "AssemblyInstruction":
                case "AssemblyPart":
                case "PartInstruction":
                    //A child row, look until you find assembly
                    int iPos = SourceRowIndex;
                    // Example: with an Assembly row at 2 and a PartInstruction row at 8, the walk
                    // checks rows 8 down to 2 and returns the ID at row 2. The layout always puts
                    // an assembly row above its children, so the walk stops before the header
                    // rows, which carry no row type.
                    while (iPos >= 0)
                    {
                        if (GetDataGridRowType(iPos) == "Assembly")
                        {
                            strReturn = GetDataGridRowItemID(iPos);
                            break;
                        }
                        else
                        {
                            iPos -= 1;
                        }
                    }
                    break;
                case "Assembly":
                    strReturn = GetDataGridRowItemID(SourceRowIndex);
                    break;
            }
            return strReturn;
        }
        /// <summary>
        /// Returns the part a row belongs to. An AssemblyPart row gives its own ID, a
        /// PartInstruction row gives the nearest AssemblyPart row above it, and every other type
        /// gives "".
        /// </summary>
        private string GetParentPartIDFromDataGrid(int SourceRowIndex)
        {
            string strReturn = "";
            string SourcePartRowType = GetDataGridRowType(SourceRowIndex);
            switch (SourcePartRowType)
            {
                case "PartInstruction":
                    //A child row, look until you find the part
                    int iPos = SourceRowIndex;
                    // Example: with the part at row 6 and instructions at 7 and 8, starting from 8
                    // checks 8 and 7 and then returns the ID at row 6.
                    while (iPos >= 0)
                    {
                        if (GetDataGridRowType(iPos) == "AssemblyPart")
                        {
                            strReturn = GetDataGridRowItemID(iPos);
                            break;
                        }
                        else
                        {
                            iPos -= 1;
                        }
                    }
                    break;
                case "AssemblyPart":
                    strReturn = GetDataGridRowItemID(SourceRowIndex);
                    break;
            }
            return strReturn;
        }
        #region Public Proeprties
        
        /// <summary>
        /// Setting replaces the list reference and rebuilds at once. Setting both properties
        /// therefore rebuilds twice, and only the second rebuild sees both new lists. A null list
        /// makes the rebuild throw when it enumerates it.
        /// </summary>
        public BaseUnitList Products
        {
            get
            {
                return this.oProducts;
            }
            set
            {
                this.oProducts = value;
                RefreshMainGrid();
            }
        }

       
        /// <summary>
        /// Same contract as Products: the new list is stored, then the whole grid is rebuilt from
        /// both lists.
        /// </summary>
        public AssemblyList Assemblies
        {
            get
            {
                return this.oAssemblies;
            }
            set
            {
                this.oAssemblies = value;
                RefreshMainGrid();
            }
        }


        #endregion

       
        /// <summary>
        /// Hooked to Load in InitializeComponent; builds the grid on first load from whatever lists
        /// are set by then, which are empty by default.
        /// </summary>
        private void GridOverview_Load(object sender, EventArgs e)
        {
            RefreshMainGrid();
        }
    }
}
