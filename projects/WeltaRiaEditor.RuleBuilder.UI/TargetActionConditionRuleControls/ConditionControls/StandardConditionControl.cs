/*
 * Provides a rule-editor control for building rule conditions: a tree of available fields beside
 * an iGrid whose rows are conditions grouped by a "Case" column. Each row has Field, Relationship
 * and Value cells, plus optional visibility, CheckWhere, WithSubUnitName and WithProductType
 * columns, which start hidden. The constructor fills reusable dropdown lists once. The
 * relationship lists are stored per AllowedRelationships key, and SetupRelationshipColumn later
 * attaches one of them to a row's Relationship cell. Assigning SourceRuleDefinition triggers
 * OnSourceRuleChanged, and Initialize must be called to hand the control its EditorAppObject.
 * LoadConditionTargetFilter fills a row's CheckWhere cell and then enables or clears the two
 * filter cells that depend on it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using TormeVex;
using ZALDETIA.Controls;

using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.PKToolsDataAccess;
using WeltaRiaEditor.RuleBuilder.Core;
using WeltaRiaEditor.TemplatesLogicCore;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    public partial class StandardConditionControl : BaseControl
    {
        #region Member Variables
        /// <summary>
        /// Backing field for SourceRuleDefinition; it is replaced only through that setter, which
        /// raises OnSourceRuleChanged when the value changes.
        /// </summary>
        private RuleDefinition oSourceRuleDef;
        /// <summary>
        /// Set and read only through CustomFunctionType; changing it triggers no refresh of the
        /// grid or dropdowns.
        /// </summary>
        private CustomFunctionTypes oCustomFunctionType;
        /// <summary>
        /// These flags start false, matching the [DefaultValue(false)] on their properties, and are
        /// changed only through those property setters.
        /// </summary>
        private bool bShowCustomSizingConditions;
        private bool bShowWindowLocationConditions;
        private bool bShowMullConditions;
        private bool m_bSetVisibilityColumnData;
        private bool m_bShowCustomCalculations;
        private bool m_bShowDetailDrawings;
        private int m_iNumOfAndOrRules;
        private bool m_bInsertingCopiedRows;
        private QuestionConditionTypes m_oInsertQuestionConditionType;
        private Template[] m_oAllTemplates;
        private List<string> _availableDiscounts;
        private IEnumerable<DetailDrawing> m_lAvailableDetailDrawings;
        private EditorAppObject _appObject;
        private IContainer components;
        private SplitContainer splitContainer1;
        private TreeView tvAvailableFields;
        private Label labelAvailableFields;
        private SplitContainer splitContainer2;
        private SplitContainer splitContainer3;
        private Button btnAssign;
        private Label labelCurrentCondition;
        private Button btnUnassign;
        private iGrid iGridConditions;
        private iGCellStyle iGrid1DefaultCellStyle;
        private iGColHdrStyle iGrid1DefaultColHdrStyle;
        private ToolStripContainer toolStripContainer1;
        private ToolStrip toolStrip1;
        private ToolStripButton tsbExpandAll;
        private ToolStripButton tsbCollapseAll;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripButton tsbAddCase;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripButton tsbCopy;
        private ToolStripButton tsbPaste;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripButton tsbDelete;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripButton tsbMoveUp;
        private ToolStripButton tsbMoveDown;
        private Panel pnlDisable;
        private CheckBox chkDisableRuleBox;
        private Panel pnlMain;
        private iGCellStyle iGrid1RowTextColCellStyle;
        /// <summary>
        /// Starts at -1 and keeps that value until a caller assigns PriceBookID.
        /// </summary>
        private int iPriceBookID = -1;
        /// <summary>
        /// These flags start true, matching the [DefaultValue(true)] attributes on their
        /// properties, so the Windows Forms designer writes a setting to generated code only when
        /// it is switched to false.
        /// </summary>
        private bool bShowWindowQAConditions = true;
        private bool bShowGrilleAppQACondiations = true;
        private bool bShowGrillePatternQACondiations = true;
        private bool bShowWrappingQAConditions = true;
        private bool bShowGrilleAppConditions = true;
        private bool bShowGrillePatternConditions = true;
        private bool bShowWindowDAConditions = true;
        private bool m_bShowWindowConditions = true;
        private bool m_bShowWindowSetConditions = true;
        private bool m_bShowWindowGroupConditions = true;
        private bool m_bShowWindowSetDimensions = true;
        private bool m_bShowWrappingWidthHeight = true;
        private bool m_bShowLookRow = true;
        /// <summary>
        /// Each list is built once in the constructor and can be assigned to any number of cells; a
        /// single list object serves every cell it is attached to, so its items are shared by all
        /// of them.
        /// </summary>
        private iGDropDownList oAvailableCustomSizingOptions = new iGDropDownList();
        private iGDropDownList oAvailableWindowLocationOptions = new iGDropDownList();
        private iGDropDownList oAvailableLookRowOptions = new iGDropDownList();
        private iGDropDownList oAvailableShapeTypeOptions = new iGDropDownList();
        private iGDropDownList oAvailableMullOrientations = new iGDropDownList();
        private iGDropDownList oAvailableMullTypes = new iGDropDownList();
        /// <summary>
        /// Maps each allowed relationship set to its own operator list. The constructor adds
        /// exactly five keys, and SetupRelationshipColumn indexes it directly, so a key that was
        /// never added raises KeyNotFoundException.
        /// </summary>
        private Dictionary<AllowedRelationships, iGDropDownList> oAvailableRelationshipTypeListings = new Dictionary<AllowedRelationships, iGDropDownList>();
        private iGDropDownList oRelationshipTypeListings = new iGDropDownList();
        /// <summary>
        /// Starts at 1, while the two paste and copy case fields below start at -1.
        /// </summary>
        private int m_iCurrentCase = 1;
        private int m_iPasteIntoCase = -1;
        private int m_iPreviousCopiedRowCase = -1;
        private Dictionary<string, bool> m_dicCollapseState = new Dictionary<string, bool>();
        /// <summary>
        /// Filled in the constructor with every WebConfiguratorContext value except those reported
        /// as hidden; each item stores the value as an int.
        /// </summary>
        private iGDropDownList oAvailableConfiguratorContexts = new iGDropDownList();
        private iGDropDownList oAvailableParentCultures = new iGDropDownList();
        #endregion

        #region Constructor
        /// <summary>
        /// Builds the static dropdown contents and the full column layout of the conditions grid,
        /// so a freshly created control already has every column, some hidden, before any rule is
        /// loaded.
        /// </summary>
        public StandardConditionControl()
        {
            // Must run first, because it creates iGridConditions and tvAvailableFields, which
            // every statement below dereferences.
            InitializeComponent();

            // The KeyUp handler is attached here in code rather than through the
            // designer-generated setup.
            this.tvAvailableFields.KeyUp += new KeyEventHandler(tvAvailableFields_KeyUp);

            #region Custom Sizing Options dropdown
            // Item values are the enum cast to int, with localized display text, so a cell using
            // this list holds an int rather than a CustomFunctionTypes value.
            this.oAvailableCustomSizingOptions.Items.Add((int)CustomFunctionTypes.None, PKToolsBusinessLogic.Strings.CustomSizings_None);
            this.oAvailableCustomSizingOptions.Items.Add((int)CustomFunctionTypes.CustomWidth, PKToolsBusinessLogic.Strings.CustomSizings_CustomWidth);
            this.oAvailableCustomSizingOptions.Items.Add((int)CustomFunctionTypes.CustomHeight, PKToolsBusinessLogic.Strings.CustomSizings_CustomHeight);
            this.oAvailableCustomSizingOptions.Items.Add((int)CustomFunctionTypes.CustomBoth, PKToolsBusinessLogic.Strings.CustomSizings_CustomBoth);
            #endregion

            #region Window Location Options dropdown
            // Same pattern as the sizing list: the int value of each StandardWindowLocations
            // member paired with its localized name, seven entries in all.
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.Standard, PKToolsBusinessLogic.Strings.StandardWindowLocations_Standard);
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.LeftFlank, PKToolsBusinessLogic.Strings.StandardWindowLocations_LeftFlank);
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.LeftCenter, PKToolsBusinessLogic.Strings.StandardWindowLocations_LeftCenter);
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.Center, PKToolsBusinessLogic.Strings.StandardWindowLocations_Center);
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.RightCenter, PKToolsBusinessLogic.Strings.StandardWindowLocations_RightCenter);
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.RightFlank, PKToolsBusinessLogic.Strings.StandardWindowLocations_RightFlank);
            this.oAvailableWindowLocationOptions.Items.Add((int)StandardWindowLocations.Top, PKToolsBusinessLogic.Strings.StandardWindowLocations_Top);
            #endregion

            #region LookRow Options dropdown
            // The bounds are inclusive, giving six items whose value is the int and whose text is
            // its digits; for example, i = 3 adds value 3 shown as "3".
            for (int i = 1; i <= 6; i++)
            {
                this.oAvailableLookRowOptions.Items.Add(i, i.ToString());
            }
            #endregion

            #region Shape Type Options dropdown
            // Three shape groups, stored as int values like the lists above.
            this.oAvailableShapeTypeOptions.Items.Add((int)ShapeGroups.Polygon, PKToolsBusinessLogic.Strings.ShapeGroups_Polygon);
            this.oAvailableShapeTypeOptions.Items.Add((int)ShapeGroups.PolygonNotRectangle, PKToolsBusinessLogic.Strings.ShapeGroups_PolygonNotRectangle);
            this.oAvailableShapeTypeOptions.Items.Add((int)ShapeGroups.Radius, PKToolsBusinessLogic.Strings.ShapeGroups_Radius);
            #endregion

            #region Mull Orientations Options dropdown
            // Two orientations, horizontal then vertical, stored as ints.
            this.oAvailableMullOrientations.Items.Add((int)MullOrientations.Horizontal, PKToolsBusinessLogic.Strings.MullOrientations_Horizontal);
            this.oAvailableMullOrientations.Items.Add((int)MullOrientations.Vertical, PKToolsBusinessLogic.Strings.MullOrientations_Vertical);
            #endregion

            #region Mull Types Options dropdown
            // Four mull types, stored as ints in the order added.
            this.oAvailableMullTypes.Items.Add((int)MullTypes.AlignedWith, PKToolsBusinessLogic.Strings.MullTypes_AlignedWith);
            this.oAvailableMullTypes.Items.Add((int)MullTypes.CommonFrame, PKToolsBusinessLogic.Strings.MullTypes_CommonFrame);
            this.oAvailableMullTypes.Items.Add((int)MullTypes.FactoryMull, PKToolsBusinessLogic.Strings.MullTypes_FactoryMull);
            this.oAvailableMullTypes.Items.Add((int)MullTypes.FieldMull, PKToolsBusinessLogic.Strings.MullTypes_FieldMull);
            #endregion

            //visible web configurator contexts for dropdown
            var lHiddenWebConfigContexts = CoreRoutines.EnumerateHiddenWebConfiguratorContexts().ToList();
            // Walks every declared member of the enum. The hidden contexts were copied into a list
            // with ToList, so the hidden-context enumeration runs once instead of once per
            // Contains check.
            foreach (WebConfiguratorContext oContext in Enum.GetValues(typeof(WebConfiguratorContext)))
            {
                // Only contexts absent from the hidden list become dropdown items.
                if (!lHiddenWebConfigContexts.Contains(oContext))
                {
                    // The display text is looked up through the shared resource manager rather
                    // than the strings used by the other lists.
                    this.oAvailableConfiguratorContexts.Items.Add((int)oContext, EnumUIStaticLibrary.GetLocalizedName(oContext, CommonLibraryResources.Strings.ResourceManager));
                }
            }

            #region Relationship dropdowns
            //numeric
            iGDropDownList oRelationTypeListing = new iGDropDownList();

            // Unlike the earlier lists, the relationship lists use the ConditionTypes value itself
            // as the item value. This matches the ValueType that SetupRelationshipColumn gives the
            // cell and lets GetSelectedRelationship cast the cell value straight back to
            // ConditionTypes.
            oRelationTypeListing.AutoSubstitution = true;
            // The Numerical set has eight operators: the six comparisons plus Modulus and
            // NotModulus.
            oRelationTypeListing.Items.Add(ConditionTypes.Equal, PKToolsBusinessLogic.Strings.ConditionTypes_Equal);
            oRelationTypeListing.Items.Add(ConditionTypes.NotEqual, PKToolsBusinessLogic.Strings.ConditionTypes_NotEqual);
            oRelationTypeListing.Items.Add(ConditionTypes.GreaterThan, PKToolsBusinessLogic.Strings.ConditionTypes_GreaterThan);
            oRelationTypeListing.Items.Add(ConditionTypes.GreaterThanOrEqual, PKToolsBusinessLogic.Strings.ConditionTypes_GreaterThanOrEqual);
            oRelationTypeListing.Items.Add(ConditionTypes.LessThan, PKToolsBusinessLogic.Strings.ConditionTypes_LessThan);
            oRelationTypeListing.Items.Add(ConditionTypes.LessThanOrEqual, PKToolsBusinessLogic.Strings.ConditionTypes_LessThanOrEqual);
            oRelationTypeListing.Items.Add(ConditionTypes.Modulus, PKToolsBusinessLogic.Strings.ConditionTypes_Modulus);
            oRelationTypeListing.Items.Add(ConditionTypes.NotModulus, PKToolsBusinessLogic.Strings.ConditionTypes_NotModulus);

            // A later Add with the same key would throw ArgumentException, so each
            // AllowedRelationships value may appear only once.
            this.oAvailableRelationshipTypeListings.Add(AllowedRelationships.Numerical, oRelationTypeListing);

            // A fresh list is created for each key so that the sets do not share one item
            // collection; reusing the object would merge their operators.
            oRelationTypeListing = new iGDropDownList();

            oRelationTypeListing.AutoSubstitution = true;
            // NumericalExceptModulus repeats the six comparison operators and leaves out the two
            // modulus items.
            oRelationTypeListing.Items.Add(ConditionTypes.Equal, PKToolsBusinessLogic.Strings.ConditionTypes_Equal);
            oRelationTypeListing.Items.Add(ConditionTypes.NotEqual, PKToolsBusinessLogic.Strings.ConditionTypes_NotEqual);
            oRelationTypeListing.Items.Add(ConditionTypes.GreaterThan, PKToolsBusinessLogic.Strings.ConditionTypes_GreaterThan);
            oRelationTypeListing.Items.Add(ConditionTypes.GreaterThanOrEqual, PKToolsBusinessLogic.Strings.ConditionTypes_GreaterThanOrEqual);
            oRelationTypeListing.Items.Add(ConditionTypes.LessThan, PKToolsBusinessLogic.Strings.ConditionTypes_LessThan);
            oRelationTypeListing.Items.Add(ConditionTypes.LessThanOrEqual, PKToolsBusinessLogic.Strings.ConditionTypes_LessThanOrEqual);

            // Stored under NumericalExceptModulus; a cell given this set cannot select Modulus or
            // NotModulus.
            this.oAvailableRelationshipTypeListings.Add(AllowedRelationships.NumericalExceptModulus, oRelationTypeListing);

            //equal only
            oRelationTypeListing = new iGDropDownList();

            oRelationTypeListing.AutoSubstitution = true;
            // The EqualOnly set has a single item, so Equal is the only relationship that can be
            // selected.
            oRelationTypeListing.Items.Add(ConditionTypes.Equal, PKToolsBusinessLogic.Strings.ConditionTypes_Equal);

            this.oAvailableRelationshipTypeListings.Add(AllowedRelationships.EqualOnly, oRelationTypeListing);

            //equal or not equal
            oRelationTypeListing = new iGDropDownList();

            // Two operators for fields where only equality makes sense.
            oRelationTypeListing.AutoSubstitution = true;
            oRelationTypeListing.Items.Add(ConditionTypes.Equal, PKToolsBusinessLogic.Strings.ConditionTypes_Equal);
            oRelationTypeListing.Items.Add(ConditionTypes.NotEqual, PKToolsBusinessLogic.Strings.ConditionTypes_NotEqual);

            this.oAvailableRelationshipTypeListings.Add(AllowedRelationships.EqualOrNotEqual, oRelationTypeListing);

            //equal, not equal, like, not like
            oRelationTypeListing = new iGDropDownList();

            // The text-oriented set adds Like and NotLike, which UsesLikeOrNotLike later tests
            // for.
            oRelationTypeListing.AutoSubstitution = true;
            oRelationTypeListing.Items.Add(ConditionTypes.Equal, PKToolsBusinessLogic.Strings.ConditionTypes_Equal);
            oRelationTypeListing.Items.Add(ConditionTypes.NotEqual, PKToolsBusinessLogic.Strings.ConditionTypes_NotEqual);
            oRelationTypeListing.Items.Add(ConditionTypes.Like, PKToolsBusinessLogic.Strings.ConditionTypes_Like);
            oRelationTypeListing.Items.Add(ConditionTypes.NotLike, PKToolsBusinessLogic.Strings.ConditionTypes_NotLike);

            // Fifth and last key; any other AllowedRelationships value has no listing here.
            this.oAvailableRelationshipTypeListings.Add(AllowedRelationships.EqualNotEqualLikeNotLike, oRelationTypeListing);

            // Only the local variable is cleared; the dictionary still holds every list created
            // above.
            oRelationTypeListing = null;
            #endregion

            #region Conditions Grid
            //Two frozen columns
            this.iGridConditions.FrozenArea.ColCount = 2;
            // The frozen area covers the first two columns added below, Case and Field, so they
            // stay in view while the wider value and filter columns scroll horizontally.
            this.iGridConditions.FrozenArea.ColsEdge.Width = 2;

            //Case
            this.iGridConditions.Cols.Add("Case", Strings.OrCase);
            //Select Field
            this.iGridConditions.Cols.Add("Field", Strings.Field);
            // Field is the only column given custom sorting; every other column added here has
            // sorting turned off.
            this.iGridConditions.Cols["Field"].Width = 185;
            // With iGSortType.Custom the grid does not order this column by its own value
            // comparison but relies on custom comparison handling.
            this.iGridConditions.Cols["Field"].SortType = iGSortType.Custom;
            //Relation
            this.iGridConditions.Cols.Add(COLKEY_RELATIONSHIP, Strings.Relationship);
            // The column is added under the COLKEY_RELATIONSHIP key, which SetupRelationshipColumn
            // and GetSelectedRelationship use to find the cell in each row.
            this.iGridConditions.Cols[COLKEY_RELATIONSHIP].Width = 85;
            this.iGridConditions.Cols[COLKEY_RELATIONSHIP].SortType = iGSortType.None;
            //Enter Value
            this.iGridConditions.Cols.Add("Value", Strings.Value);
            // The Value column is the widest of the main columns at 200 pixels.
            this.iGridConditions.Cols["Value"].Width = 200;
            this.iGridConditions.Cols["Value"].SortType = iGSortType.None;

            //Condition Visibility
            this.iGridConditions.Cols.Add(COLKEY_VISIBILITY, Strings.ColumnHeaderConditionFailsIfNotVisible);
            // The width comes from GetConditionVisibleColumnWidth rather than a fixed number, and
            // the column stays hidden until it is switched on.
            this.iGridConditions.Cols[COLKEY_VISIBILITY].Width = this.GetConditionVisibleColumnWidth();
            this.iGridConditions.Cols[COLKEY_VISIBILITY].Visible = false;
            this.iGridConditions.Cols[COLKEY_VISIBILITY].SortType = iGSortType.None;

            //CheckWhere
            this.iGridConditions.Cols.Add(COLKEY_CHECKWHERE, Strings.ColumnHeaderCheckWhere);
            // The three filter columns below share one pattern: editable, selectable, light gray
            // background and hidden by default.
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].SortType = iGSortType.None;
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].Width = 140;
            // The column is explicitly not read-only so that the condition target can be picked
            // per row once the column is shown.
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].CellStyle.ReadOnly = iGBool.False;
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].CellStyle.Selectable = iGBool.True;
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].CellStyle.BackColor = Color.LightGray;
            // While this column is hidden, LoadConditionTargetFilter returns at once and leaves
            // the filter cells untouched.
            this.iGridConditions.Cols[COLKEY_CHECKWHERE].Visible = false;
            // Runs only after the CheckWhere column has been added and styled above.
            this.PopulateCheckWhereDropdown(true);

            //WithSubUnitName
            this.iGridConditions.Cols.Add(COLKEY_WITHSUBUNITNAME, Strings.ColumnHeaderWithSubunitName);
            // The column holds the sub-unit name that SetupConditionTargetFilterColumns copies
            // from the filter rule.
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].SortType = iGSortType.None;
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].Width = 110;
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].CellStyle.ReadOnly = iGBool.False;
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].CellStyle.Selectable = iGBool.True;
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].CellStyle.BackColor = Color.LightGray;
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].Visible = false;
            // Values are typed as string to match the SubUnitName written into these cells.
            this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].CellStyle.ValueType = typeof(string);

            //WithProductType
            this.iGridConditions.Cols.Add(COLKEY_WITHPRODUCTTYPE, Strings.ColumnHeaderWithProductType);
            // The column holds a product type chosen from templates when the condition target
            // allows filtering by product type.
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].SortType = iGSortType.None;
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].Width = 150;
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].CellStyle.ReadOnly = iGBool.False;
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].CellStyle.Selectable = iGBool.True;
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].CellStyle.BackColor = Color.LightGray;
            // The column gets its own empty dropdown list; per-cell contents are supplied later
            // through PopulateTemplateDropdownCell.
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].CellStyle.DropDownControl = new iGDropDownList();
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].Visible = false;
            // The column-level value type is string, but a cell may be given a ProductTypes value
            // by the template dropdown code.
            this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].CellStyle.ValueType = typeof(string);

            // Grouping by the Case column makes the grid show one group row per distinct case
            // value, with its condition rows beneath it.
            this.iGridConditions.GroupObject.Add("Case");
            // Group rows at the first level are made editable, unlike the grid's default.
            this.iGridConditions.GroupRowLevelStyles[0].ReadOnly = iGBool.False;
            // Adds 15 pixels to the height the header row already has.
            this.iGridConditions.Header.Rows[0].Height += 15;

            #endregion
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Only stores the application object; nothing is loaded or refreshed here, so callers must
        /// invoke it before code that relies on _appObject.
        /// </summary>
        public void Initialize(EditorAppObject appObject)
        {
            this._appObject = appObject;
        }
        #endregion

        #region Properties

        /// <summary>
        /// The setter compares the new rule with the current one and calls OnSourceRuleChanged only
        /// on a change, so assigning the same rule again does not reload anything.
        /// </summary>
        public RuleDefinition SourceRuleDefinition
        {
            get
            {
                return this.oSourceRuleDef;
            }
            set
            {
                if (this.oSourceRuleDef != value)
                {
                    this.oSourceRuleDef = value;
                    this.OnSourceRuleChanged();
                }
            }
        }

        /// <summary>
        /// A plain stored setting; the equality check in the setter only skips a redundant
        /// assignment.
        /// </summary>
        public CustomFunctionTypes CustomFunctionType
        {
            get
            {
                return this.oCustomFunctionType;
            }
            set
            {
                if (this.oCustomFunctionType != value)
                {
                    this.oCustomFunctionType = value;
                }
            }
        }

        /// <summary>
        /// The getter returns -1 until a price book ID has been assigned.
        /// </summary>
        public int PriceBookID
        {
            get
            {
                return this.iPriceBookID;
            }
            set
            {
                if (this.iPriceBookID != value)
                {
                    this.iPriceBookID = value;
                }
            }
        }

        /// <summary>
        /// Each Show* property below only stores its flag; setting one does not show or hide any
        /// column or tree node by itself.
        /// </summary>
        [DefaultValue(false)]
        public bool ShowCustomSizingConditions
        {
            get
            {
                return this.bShowCustomSizingConditions;
            }
            set
            {
                if (this.bShowCustomSizingConditions != value)
                {
                    this.bShowCustomSizingConditions = value;
                }
            }
        }

        [DefaultValue(false)]
        public bool ShowWindowLocationConditions
        {
            get
            {
                return this.bShowWindowLocationConditions;
            }
            set
            {
                if (this.bShowWindowLocationConditions != value)
                {
                    this.bShowWindowLocationConditions = value;
                }
            }
        }

        /// <summary>
        /// Defaults to true, as its backing field is initialized to true.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowWindowQAConditions
        {
            get
            {
                return this.bShowWindowQAConditions;
            }
            set
            {
                if (this.bShowWindowQAConditions != value)
                {
                    this.bShowWindowQAConditions = value;
                }
            }
        }

        /// <summary>
        /// The property name and its backing field are spelled "Condiations", while the pattern-QA
        /// property below uses the correct spelling over a misspelled field.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowGrilleAppQACondiations
        {
            get
            {
                return this.bShowGrilleAppQACondiations;
            }
            set
            {
                if (this.bShowGrilleAppQACondiations != value)
                {
                    this.bShowGrilleAppQACondiations = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowGrillePatternQAConditions
        {
            get
            {
                return this.bShowGrillePatternQACondiations;
            }
            set
            {
                if (this.bShowGrillePatternQACondiations != value)
                {
                    this.bShowGrillePatternQACondiations = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWrappingQAConditions
        {
            get
            {
                return this.bShowWrappingQAConditions;
            }
            set
            {
                if (this.bShowWrappingQAConditions != value)
                {
                    this.bShowWrappingQAConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowGrilleAppConditions
        {
            get
            {
                return this.bShowGrilleAppConditions;
            }
            set
            {
                if (this.bShowGrilleAppConditions != value)
                {
                    this.bShowGrilleAppConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowGrillePatternConditions
        {
            get
            {
                return this.bShowGrillePatternConditions;
            }
            set
            {
                if (this.bShowGrillePatternConditions != value)
                {
                    this.bShowGrillePatternConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWindowDAConditions
        {
            get
            {
                return this.bShowWindowDAConditions;
            }
            set
            {
                if (this.bShowWindowDAConditions != value)
                {
                    this.bShowWindowDAConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWindowConditions
        {
            get
            {
                return this.m_bShowWindowConditions;
            }
            set
            {
                if (this.m_bShowWindowConditions != value)
                {
                    this.m_bShowWindowConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWindowSetConditions
        {
            get
            {
                return this.m_bShowWindowSetConditions;
            }
            set
            {
                if (this.m_bShowWindowSetConditions != value)
                {
                    this.m_bShowWindowSetConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWindowSetDimensions
        {
            get
            {
                return this.m_bShowWindowSetDimensions;
            }
            set
            {
                if (this.m_bShowWindowSetDimensions != value)
                {
                    this.m_bShowWindowSetDimensions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowLookRow
        {
            get
            {
                return this.m_bShowLookRow;
            }
            set
            {
                if (this.m_bShowLookRow != value)
                {
                    this.m_bShowLookRow = value;
                }
            }
        }

        [DefaultValue(false)]
        public bool ShowDetailDrawings
        {
            get
            {
                return this.m_bShowDetailDrawings;
            }
            set
            {
                if (this.m_bShowDetailDrawings != value)
                {
                    this.m_bShowDetailDrawings = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWindowGroupConditions
        {
            get
            {
                return this.m_bShowWindowGroupConditions;
            }
            set
            {
                if (this.m_bShowWindowGroupConditions != value)
                {
                    this.m_bShowWindowGroupConditions = value;
                }
            }
        }

        [DefaultValue(true)]
        public bool ShowWrappingWidthHeight
        {
            get
            {
                return this.m_bShowWrappingWidthHeight;
            }
            set
            {
                if (this.m_bShowWrappingWidthHeight != value)
                {
                    this.m_bShowWrappingWidthHeight = value;
                }
            }
        }

        /// <summary>
        /// Defaults to false, like the custom sizing and window location flags.
        /// </summary>
        [DefaultValue(false)]
        public bool ShowMullConditions
        {
            get
            {
                return this.bShowMullConditions;
            }
            set
            {
                if(this.bShowMullConditions != value)
                {
                    this.bShowMullConditions = value;
                }
            }
        }

        [DefaultValue(false)]
        public bool ShowCustomCalculations
        {
            get
            {
                return this.m_bShowCustomCalculations;
            }
            set
            {
                if (this.m_bShowCustomCalculations != value)
                {
                    this.m_bShowCustomCalculations = value;
                }
            }
        }

        /// <summary>
        /// Fixed answer identifying this detail control as the condition editor, whatever rule is
        /// loaded.
        /// </summary>
        public override RuleDetailControlTypes Type
        {
            get
            {
                return RuleDetailControlTypes.Condition;
            }
        }

        /// <summary>
        /// True as soon as the grid holds any row; it does not check whether the rows carry a field
        /// or value.
        /// </summary>
        public bool HasConditions
        {
            get
            {
                return (this.iGridConditions.Rows.Count > 0);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Gives one row's Relationship cell the operator list for the allowed set and preselects
        /// typeToSelect if that list contains it. If the operator is not in the set, for example
        /// Like with NumericalExceptModulus, the cell's value is left as it was.
        /// </summary>
        private void SetupRelationshipColumn(iGRow row, AllowedRelationships allowed, ConditionTypes typeToSelect)
        {
            // Indexing throws KeyNotFoundException for a set that the constructor did not
            // register.
            iGDropDownList oRelationshipTypesToUse = this.oAvailableRelationshipTypeListings[allowed];
            iGCell oRelationshipCell = row.Cells[COLKEY_RELATIONSHIP];

            // Setup pop-up menu
            oRelationshipCell.ValueType = typeof(ConditionTypes);
            // The shared list object is attached, not a copy, so every row using the same allowed
            // set sees the same items.
            oRelationshipCell.DropDownControl = oRelationshipTypesToUse;

            foreach (iGDropDownListItem item in oRelationshipTypesToUse.Items)
            {
                // The cast holds because every relationship list was filled with ConditionTypes
                // item values; each list has distinct items, so at most one matches.
                if ((ConditionTypes)item.Value == typeToSelect)
                {
                    // Set default value
                    oRelationshipCell.DropDownControl.SelectedItem = item;
                    // Stores the enum value itself, which GetSelectedRelationship later casts
                    // back.
                    oRelationshipCell.Value = typeToSelect;
                }
            }
        }

        /// <summary>
        /// Reads the Relationship cell of a row and returns the enum value zero when the cell is
        /// empty instead of throwing on the cast.
        /// </summary>
        private ConditionTypes GetSelectedRelationship(iGRow row)
        {
            iGCell oRelationshipCell = row.Cells[COLKEY_RELATIONSHIP];
            // An empty cell, such as a row whose relationship was never set up, takes the fallback
            // path.
            if (oRelationshipCell.Value != null)
            {
                return (ConditionTypes)oRelationshipCell.Value;
            }
            return 0;
        }

        /// <summary>
        /// True only when the selected operator is Like or NotLike; an empty cell yields zero,
        /// which gives false unless one of those two members has the value zero.
        /// </summary>
        private bool UsesLikeOrNotLike(iGRow row)
        {
            ConditionTypes oRelationship = GetSelectedRelationship(row);

            return oRelationship == ConditionTypes.Like || oRelationship == ConditionTypes.NotLike;
        }

        /// <summary>
        /// Loads a rule's condition target into a row and then sets the dependent filter cells to
        /// match it.
        /// </summary>
        private void LoadConditionTargetFilter(iGRow Row, SimpleRule SourceRule)
        {
            // When CheckWhere is hidden, none of the three filter cells are touched, so they keep
            // whatever values they already hold.
            if (!this.iGridConditions.Cols[COLKEY_CHECKWHERE].Visible)
            {
                return;
            }

            // The cell is enabled before the value is written, so a cell disabled for an earlier
            // rule becomes editable again.
            this.EnableCell(Row.Cells[COLKEY_CHECKWHERE]);
            Row.Cells[COLKEY_CHECKWHERE].Value = SourceRule.ConditionTarget;

            // The row index is passed on because the filter cells are looked up by column and then
            // by row.
            this.SetupConditionTargetFilterColumns(Row.Index, SourceRule.ConditionTarget, SourceRule.ConditionTargetFilterRule);
        }

        /// <summary>
        /// Turns a condition target into which filter cells are usable: PassIfNoMatchingTarget uses
        /// neither, CheckSinglePiece uses sub-unit name only, CheckSubUnit uses both, and
        /// CheckMulls uses product type only. Disabled cells are cleared to null.
        /// </summary>
        private void SetupConditionTargetFilterColumns(int RowIndex, ConditionTargetType TargetType, SimpleRule ConditionTargetFilterRule)
        {
            // Both cells are fetched through the column's cell collection by row index; an index
            // outside the grid's rows throws.
            iGCell SubUnitNameCell = this.iGridConditions.Cols[COLKEY_WITHSUBUNITNAME].Cells[RowIndex];
            iGCell ProductTypeCell = this.iGridConditions.Cols[COLKEY_WITHPRODUCTTYPE].Cells[RowIndex];

            bool IsFilteredBySubUnitName;
            bool IsFilteredByProductType;

            // The two flags fully decide the enable and clear steps below, so supporting a new
            // target type only needs a case here.
            switch (TargetType)
            {
                case ConditionTargetType.PassIfNoMatchingTarget:
                    IsFilteredBySubUnitName = false;
                    IsFilteredByProductType = false;
                    break;
                case ConditionTargetType.CheckSinglePiece:
                    IsFilteredBySubUnitName = true;
                    IsFilteredByProductType = false;
                    break;
                case ConditionTargetType.CheckSubUnit:
                    IsFilteredBySubUnitName = true;
                    IsFilteredByProductType = true;
                    break;
                case ConditionTargetType.CheckMulls:
                    IsFilteredBySubUnitName = false;
                    IsFilteredByProductType = true;
                    break;
                // Any target type not listed above disables both filter cells, the same as
                // PassIfNoMatchingTarget.
                default:
                    IsFilteredBySubUnitName = false;
                    IsFilteredByProductType = false;
                    break;
            }

            if (IsFilteredBySubUnitName)
            {
                this.EnableCell(SubUnitNameCell);
                // The null-conditional operator writes null when there is no filter rule, leaving
                // the enabled cell empty instead of throwing.
                SubUnitNameCell.Value = ConditionTargetFilterRule?.SubUnitName;
            }
            else
            {
                this.DisableCell(SubUnitNameCell);
                // Clearing the value keeps a stale sub-unit name from an earlier target from
                // staying in a cell the user cannot edit.
                SubUnitNameCell.Value = null;
            }

            if (IsFilteredByProductType)
            {
                this.EnableCell(ProductTypeCell);
                // The choices come from MullProduct templates. Nothing is preselected when there
                // is no filter rule or its ProductType is None; otherwise the current product type
                // is passed boxed as an object.
                this.PopulateTemplateDropdownCell(
                    ProductTypeCell,
                    TemplateTypes.MullProduct,
                    (ConditionTargetFilterRule == null || ConditionTargetFilterRule.ProductType == ProductTypes.None)
                        ? null
                        : ((object)ConditionTargetFilterRule.ProductType));
            }
            else
            {
                // The product type cell is disabled and cleared for targets that do not filter by
                // product type, for example CheckSinglePiece.
                this.DisableCell(ProductTypeCell);
                ProductTypeCell.Value = null;
            }
        }
        
        #region Constants
        /// <summary>
        /// The value of the cell used to store the column key for the condition visibility column.
        /// </summary>
        private const string COLKEY_VISIBILITY = "vi";
        /// <summary>
        /// The value of the cell used to store the column key for the ConditionTarget of a Rule.
        /// </summary>
        private const string COLKEY_CHECKWHERE = "cw";
        /// <summary>
        /// The value of the cell used to store the column key for the ConditionTarget SubUnitName of a Rule.
        /// </summary>
        private const string COLKEY_WITHSUBUNITNAME = "sun";
        /// <summary>
        /// The value of the cell used to store the column key for the ConditionTarget ProductType of a Rule.
        /// </summary>
        private const string COLKEY_WITHPRODUCTTYPE = "wpt";
        /// <summary>
        /// The value of the cell used to store the column key for the Relationship.
        /// </summary>
        private const string COLKEY_RELATIONSHIP = "Relationship";
        /// <summary>
        /// Name of the xml node indicating a Configurator Context.
        /// </summary>
        private const string NODENAME_CONFIGURATOR_CONTEXT = "ConfiguratorContext";
        /// <summary>
        /// Name of the xml node indicating a Client Rep.
        /// </summary>
        private const string NODENAME_CPCLIENTGROUPINGS = "ClientGroupings";
        /// <summary>
        /// Name of the xml node indicating a PK Rep.
        /// </summary>
        private const string NODENAME_PKCLIENTGROUPINGS = "PKClientGroupings";
        /// <summary>
        /// Name of the xml node indicating an Internal User.
        /// </summary>
        private const string NODENAME_INTERNALUSER = "InternalUser";
        /// <summary>
        /// Name of the xml node indicating a Detail Drawing.
        /// </summary>
        private const string NODENAME_DETAIL_DRAWINGS = "Detail Drawings";
        /// <summary>
        /// Name of the xml node indicating a LookRow.
        /// </summary>
        private const string NODENAME_LOOKROW = "LookRow";
        #endregion Constants

        #endregion
    }
}
