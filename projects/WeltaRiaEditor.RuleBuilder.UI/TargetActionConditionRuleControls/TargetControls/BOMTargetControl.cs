using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using WeltaRiaEditor.EditorClassLibrary;
using WeltaRiaEditor.PKToolsApplicationObject;
using WeltaRiaEditor.PKToolsBusinessLogic.OdbcObjects;
using WeltaRiaEditor.RuleBuilder.Core;
using WeltaRiaEditor.RuleBuilder.Core.BomRuleControls.BomRuleObjects;
using WeltaRiaEditor.RuleBuilder.Core.BomRuleControls.BomRuleActions;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
   /// <summary>
   /// Control used on the target tab of the rule detailsform/panel when the rule type requires an action
   /// view
   /// </summary>
   public partial class BOMTargetControl : BaseControl
   {
      #region data members

      // these lists are the master lists of available values
      private BindingList<KeyValuePair<string, string>> oAvailableAssemblies     = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oAvailableParts           = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oAvailableAssemblyInstructions = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oAvailablePartInstructions    = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oAvailableRoutingCodes     = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oAvailableBaseUnits     = new BindingList<KeyValuePair<string, string>>();

      // these lists are used to populate the comboboxes
      private BindingList<KeyValuePair<string, string>> oFilteredAvailableAssemblies = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oFilteredAvailableParts      = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oFilteredAvailableAssemblyInstructions = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oFilteredAvailablePartInstructions = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oFilteredAvailableRoutingCodes = new BindingList<KeyValuePair<string, string>>();
      private BindingList<KeyValuePair<string, string>> oFilteredAvailableBaseUnits = new BindingList<KeyValuePair<string, string>>();

      private bool              bAllowBlankAssembly        = false;
      private bool              bAllowBlankPart            = false;
      private bool              bAllowBlankAssemblyInstruction = false;
      private bool              bAllowBlankPartInstruction = false;
      private bool              bAllowBlankRoutingCodes    = false;
      private bool              bAllowBlankBaseUnit        = false;

      #endregion

      #region construction

      /// <summary>
      /// Constructor
      /// </summary>
      public BOMTargetControl()
      {
         InitializeComponent();

         // Key is shown to the user and Value holds the ID as a string; load and save both rely on
         // this mapping.
         cbxAssembly.DisplayMember = "Key";
         cbxAssembly.ValueMember = "Value";
         cbxAssembly.DataSource = this.FilteredAvailableAssemblies;

         cbxPart.DisplayMember = "Key";
         cbxPart.ValueMember = "Value";
         cbxPart.DataSource = FilteredAvailableParts;

         cbxAssemblyInstruction.DisplayMember = "Key";
         cbxAssemblyInstruction.ValueMember = "Value";
         cbxAssemblyInstruction.DataSource = this.FilteredAvailableAssemblyInstructions;

         cbxPartInstruction.DisplayMember = "Key";
         cbxPartInstruction.ValueMember = "Value";
         cbxPartInstruction.DataSource = this.FilteredAvailablePartInstructions;

         cbxRoutingCodes.DisplayMember = "Key";
         cbxRoutingCodes.ValueMember = "Value";
         cbxRoutingCodes.DataSource = FilteredAvailableRoutingCodes;

         cbxBaseUnits.DisplayMember = "Key";
         cbxBaseUnits.ValueMember = "Value";
         cbxBaseUnits.DataSource = this.FilteredAvailableBaseUnits;
      }

      #endregion

      #region props

      /// <summary>
      /// Provides access to the list to which values to be selected can be added
      /// </summary>
      public BindingList<KeyValuePair<string, string>> AvailableAssemblies
      {
         get { return oAvailableAssemblies; }
      }

      /// <summary>
      /// Provides access to the list to which values to be selected can be added
      /// </summary>
      public BindingList<KeyValuePair<string, string>> AvailableParts
      {
         get { return oAvailableParts; }
      }

      /// <summary>
      /// Provides access to the list to which values to be selected can be added
      /// </summary>
      public BindingList<KeyValuePair<string, string>> AvailableAssemblyInstructions
      {
         get { return oAvailableAssemblyInstructions; }
      }

      /// <summary>
      /// Provides access to the list to which values to be selected can be added
      /// </summary>
      public BindingList<KeyValuePair<string, string>> AvailablePartInstructions
      {
         get { return oAvailablePartInstructions; }
      }

      /// <summary>
      /// Provides access to the list to which values to be selected can be added
      /// </summary>
      public BindingList<KeyValuePair<string, string>> AvailableRoutingCodes
      {
         get { return oAvailableRoutingCodes; }
      }

      /// <summary>
      /// Provides access to the list to which values to be selected can be added
      /// </summary>
      public BindingList<KeyValuePair<string, string>> AvailableBaseUnits
      {
         get { return oAvailableBaseUnits; }
      }

      /// <summary>
      /// Fklag indicates that the Assembly should have the option to not have any assembly specified
      /// </summary>
      public bool AllowBlankAssembly
      {
         get { return bAllowBlankAssembly; }
      }

      /// <summary>
      /// Fklag indicates that the Part should have the option to not have any part specified
      /// </summary>
      public bool AllowBlankPart
      {
         get { return bAllowBlankPart; }
      }

      /// <summary>
      /// Fklag indicates that the Assembly Instruction should have the option to not have any value specified
      /// </summary>
      public bool AllowBlankAssemblyInstruction
      {
         get { return bAllowBlankAssemblyInstruction; }
      }

      /// <summary>
      /// Fklag indicates that the Part Instruction should have the option to not have any value specified
      /// </summary>
      public bool AllowBlankPartInstruction
      {
         get { return bAllowBlankPartInstruction; }
      }

      /// <summary>
      /// Fklag indicates that the Routing codes should have the option to not have any value specified
      /// </summary>
      public bool AllowBlankRoutingCodes
      {
         get { return bAllowBlankRoutingCodes; }
      }

      /// <summary>
      /// Fklag indicates that the Base Unit should have the option to not have any value specified
      /// </summary>
      public bool AllowBlankBaseUnit
      {
         get { return bAllowBlankBaseUnit; }
      }

      /// <summary>
      /// protected access to the filtered list
      /// </summary>
      protected BindingList<KeyValuePair<string, string>> FilteredAvailableAssemblies
      {
         get { return oFilteredAvailableAssemblies; }
      }

      /// <summary>
      /// protected access to the filtered list
      /// </summary>
      protected BindingList<KeyValuePair<string, string>> FilteredAvailableParts
      {
         get { return oFilteredAvailableParts; }
      }

      /// <summary>
      /// protected access to the filtered list
      /// </summary>
      protected BindingList<KeyValuePair<string, string>> FilteredAvailableAssemblyInstructions
      {
         get { return oFilteredAvailableAssemblyInstructions; }
      }

      /// <summary>
      /// protected access to the filtered list
      /// </summary>
      protected BindingList<KeyValuePair<string, string>> FilteredAvailablePartInstructions
      {
         get { return oFilteredAvailablePartInstructions; }
      }

      /// <summary>
      /// protected access to the filtered list
      /// </summary>
      protected BindingList<KeyValuePair<string, string>> FilteredAvailableRoutingCodes
      {
         get { return oFilteredAvailableRoutingCodes; }
      }

      /// <summary>
      /// protected access to the filtered list
      /// </summary>
      protected BindingList<KeyValuePair<string, string>> FilteredAvailableBaseUnits
      {
         get { return oFilteredAvailableBaseUnits; }
      }

      #endregion

      #region methods
      /// <summary>
      /// Returns a pair of values that represent not having a value selected
      /// </summary>
      /// <returns></returns>
      public KeyValuePair<string, string> GetNotSpecifiedPairValue()
      {
         // The Value "-1" is the marker that loading selects for a blank target and that saving
         // parses back to an ID of -1; the Key "-Any-" is what the user sees.
         return new KeyValuePair<string, string>("-Any-", "-1");
      }

      /// <summary>
      /// Handles the logic involved to populate the filtered values uased by the combo boxes
      /// This method populates the list and inserts a Not Specified value if needed
      /// </summary>
      private void RefreshFilteredAssemblies()
      {
         // Clearing first keeps repeated loads from adding the same items again.
         FilteredAvailableAssemblies.Clear();

         foreach (KeyValuePair<string, string> pair in AvailableAssemblies)
         {
            FilteredAvailableAssemblies.Add(pair);
         }

         // The "-Any-" row goes at index 0 so it sits at the top of the list, above the real
         // values.
         if (AllowBlankAssembly == true)
         {
            // indicates that this may be blank so insert the default value
            FilteredAvailableAssemblies.Insert(0, GetNotSpecifiedPairValue());
         }
      }

      /// <summary>
      /// Handles the logic involved to populate the filtered values uased by the combo boxes
      /// This method populates the list and inserts a Not Specified value if needed
      /// </summary>
      private void RefreshFilteredParts()
      {
         FilteredAvailableParts.Clear();

         foreach (KeyValuePair<string, string> pair in AvailableParts)
         {
            FilteredAvailableParts.Add(pair);
         }

         if (AllowBlankPart == true)
         {
            // indicates that this may be blank so insert the default value
            FilteredAvailableParts.Insert(0, GetNotSpecifiedPairValue());
         }
      }

      /// <summary>
      /// Handles the logic involved to populate the filtered values uased by the combo boxes
      /// This method populates the list and inserts a Not Specified value if needed
      /// </summary>
      private void RefreshFilteredAssemblyInstructions()
      {
         FilteredAvailableAssemblyInstructions.Clear();

         foreach (KeyValuePair<string, string> pair in AvailableAssemblyInstructions)
         {
            FilteredAvailableAssemblyInstructions.Add(pair);
         }

         if (AllowBlankAssemblyInstruction == true)
         {
            // indicates that this may be blank so insert the default value
            FilteredAvailableAssemblyInstructions.Insert(0, GetNotSpecifiedPairValue());
         }
      }

      /// <summary>
      /// Handles the logic involved to populate the filtered values uased by the combo boxes
      /// This method populates the list and inserts a Not Specified value if needed
      /// </summary>
      private void RefreshFilteredPartInstructions()
      {
         FilteredAvailablePartInstructions.Clear();

         foreach (KeyValuePair<string, string> pair in AvailablePartInstructions)
         {
            FilteredAvailablePartInstructions.Add(pair);
         }

         if (AllowBlankPartInstruction == true)
         {
            // indicates that this may be blank so insert the default value
            FilteredAvailablePartInstructions.Insert(0, GetNotSpecifiedPairValue());
         }
      }

      /// <summary>
      /// Handles the logic involved to populate the filtered values uased by the combo boxes
      /// This method populates the list and inserts a Not Specified value if needed
      /// </summary>
      private void RefreshFilteredRoutingCodes()
      {
         FilteredAvailableRoutingCodes.Clear();

         foreach (KeyValuePair<string, string> pair in AvailableRoutingCodes)
         {
            FilteredAvailableRoutingCodes.Add(pair);
         }

         if (AllowBlankRoutingCodes == true)
         {
            // indicates that this may be blank so insert the default value
            FilteredAvailableRoutingCodes.Insert(0, GetNotSpecifiedPairValue());
         }
      }

      /// <summary>
      /// Handles the logic involved to populate the filtered values uased by the combo boxes
      /// This method populates the list and inserts a Not Specified value if needed
      /// </summary>
      private void RefreshFilteredBaseUnits()
      {
         FilteredAvailableBaseUnits.Clear();

         foreach (KeyValuePair<string, string> pair in AvailableBaseUnits)
         {
            FilteredAvailableBaseUnits.Add(pair);
         }

         if (AllowBlankBaseUnit == true)
         {
            // indicates that this may be blank so insert the default value
            FilteredAvailableBaseUnits.Insert(0, GetNotSpecifiedPairValue());
         }
      }

      #endregion

      #region Base Control Abstract Methods
      /// <summary>
      /// Defines the type of control we are using
      /// </summary>
      public override RuleDetailControlTypes Type
      {
         get { return RuleDetailControlTypes.Target; }
      }

      /// <summary>
      /// Indicates if the current values are valid
      /// </summary>
      /// <returns></returns>
      public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
      {
         bool bRetVal = true;

         // check the base unit
         if (cbxBaseUnits.SelectedValue == null)
         {
            ValidationErrors.AddMessage("Need to select a BOM template as a target.");
            bRetVal = false;
         }

         // The assembly is checked for every category, but for categories other than Assembly the
         // list has the "-Any-" row, which satisfies this check.
         if (cbxAssembly.SelectedValue == null)
         {
            ValidationErrors.AddMessage("Need to select an assembly as a target.");
            bRetVal = false;
         }

         // Categories not listed in this switch, such as Assembly, add no further check here; the
         // assembly itself is covered above.
         BOMRuleCategories bomCat = BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDef.RuleType);
         // check the part
         switch (bomCat)
         {
            case BOMRuleCategories.AssemblyInstruction:
            case BOMRuleCategories.BomSetByAssemblyInstruction:
               if (cbxAssemblyInstruction.SelectedValue == null)
               {
                  ValidationErrors.AddMessage("Need to select an assembly instruction as a target.");
                  bRetVal = false;
               }
               break;
            case BOMRuleCategories.BomSetByRoutingCode:
               if (cbxRoutingCodes.SelectedValue == null)
               {
                  ValidationErrors.AddMessage("Need to select a routing code as a target.");
                  bRetVal = false;
               }
               break;
            case BOMRuleCategories.Part:
            case BOMRuleCategories.PartInstruction:
            case BOMRuleCategories.BomSetByPartInstruction:
            case BOMRuleCategories.BomSetByHasPart:
            case BOMRuleCategories.BomSetByQuantity:
            case BOMRuleCategories.BomSetByDescription:
               if (cbxPart.SelectedValue == null)
               {
                  ValidationErrors.AddMessage("Need to select a part as a target.");
                  bRetVal = false;
               }
               break;
         }

         // check the part instruction
         bomCat = BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDef.RuleType);
         // The part instruction categories are also in the part case above, so they need both a
         // part and a part instruction selected.
         if (bomCat == BOMRuleCategories.PartInstruction ||
            bomCat == BOMRuleCategories.BomSetByPartInstruction)
         {
            if (cbxPartInstruction.SelectedValue == null)
            {
               ValidationErrors.AddMessage("Need to select a part instruction as a target.");
               bRetVal = false;
            }
         }

         return bRetVal;
      }

      /// <summary>
      /// Handles loading the UI from the rule definition
      /// </summary>
      /// <param name="SourceRuleDef"></param>
      /// <returns></returns>
      public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
      {
         bool bRetVal = true;

         // reset all the panels
         pnlAssembly.Visible = false;
         pnlPart.Visible = false;
         pnlAssemblyInstruction.Visible = false;
         pnlPartInstruction.Visible = false;
         pnlRoutingCodes.Visible = false;
         pnlBaseUnit.Visible = false;

         // reset the allowable flags
         bAllowBlankAssembly = false;
         bAllowBlankPart = false;
         bAllowBlankAssemblyInstruction = false;
         bAllowBlankPartInstruction = false;
         bAllowBlankRoutingCodes = false;

         // The action is cast with "as", so a rule whose ActionInformation is not a BOMRuleAction
         // gives null here and the later reads of its target IDs would throw.
         BOMRuleAction action = SourceRuleDef.ActionInformation as BOMRuleAction;

         BOMRuleCategories bomCat = BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDef.RuleType);
         // this dictates which target fields we need
         switch (bomCat)
         {
            case BOMRuleCategories.Assembly:
               pnlAssembly.Visible = true;
               bAllowBlankPart = true;
               bAllowBlankAssemblyInstruction = true;
               bAllowBlankPartInstruction = true;
               break;
            case BOMRuleCategories.Part:
            case BOMRuleCategories.BomSetByHasPart:
            case BOMRuleCategories.BomSetByQuantity:
            case BOMRuleCategories.BomSetByDescription:
               pnlPart.Visible = true;
               bAllowBlankAssembly = true;
               bAllowBlankAssemblyInstruction = true;
               bAllowBlankPartInstruction = true;
               break;
            case BOMRuleCategories.AssemblyInstruction:
            case BOMRuleCategories.BomSetByAssemblyInstruction:
               pnlAssemblyInstruction.Visible = true;
               bAllowBlankAssembly = true;
               bAllowBlankPart = true;
               bAllowBlankPartInstruction = true;
               break;
            case BOMRuleCategories.PartInstruction:
            case BOMRuleCategories.BomSetByPartInstruction:
               pnlPartInstruction.Visible = true;
               bAllowBlankAssembly = true;
               bAllowBlankPart = true;
               bAllowBlankAssemblyInstruction = true;
               break;
            case BOMRuleCategories.BomSetByRoutingCode:
               pnlRoutingCodes.Visible = true;
               bAllowBlankAssembly = true;
               bAllowBlankPart = true;
               bAllowBlankAssemblyInstruction = true;
               bAllowBlankPartInstruction = true;
               break;
         }

         // The base unit list always gets the "-Any-" row, whatever the category. Its flag is set
         // here rather than in the reset block above, so it is never false once a rule has been
         // loaded.
         bAllowBlankBaseUnit = true;

         // The refresh calls must run after the switch has set the blank flags, because each one
         // reads its flag to decide whether to insert the "-Any-" row; running them earlier would
         // build the lists with the previous rule's flags.
         RefreshFilteredAssemblies();
         RefreshFilteredParts();
         RefreshFilteredAssemblyInstructions();
         RefreshFilteredPartInstructions();
         RefreshFilteredRoutingCodes();
         RefreshFilteredBaseUnits();

         #region Load the current rule's values

         // Only the assembly and part categories load their primary selection in this switch; the
         // instruction and routing code selections are loaded below for all categories.
         switch (BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDef.RuleType))
         {
            case BOMRuleCategories.Assembly:
               if (action.TargetAssemblyID > 0)
               {
                  // The ID is matched as a string against the pair's Value, since the lists hold
                  // string values; an ID not in the list leaves no valid match in the combo box.
                  cbxAssembly.SelectedValue = action.TargetAssemblyID.ToString();
               }
               else
               {
                  if (AllowBlankAssembly == true)
                  {
                     // "-1" matches the Value of the pair from GetNotSpecifiedPairValue, which the
                     // refresh step inserted at index 0 because the blank flag is set, so this
                     // selects the "-Any-" row.
                     cbxAssembly.SelectedValue = "-1";
                  }
                  else
                  {
                     // With no blank row to fall back on, index -1 leaves the combo box with no
                     // selection, so SelectedValue is null and AreRuleDetailsValid reports the
                     // missing target.
                     cbxAssembly.SelectedIndex = -1;
                  }
               }
               break;
            case BOMRuleCategories.Part:
            case BOMRuleCategories.BomSetByHasPart:
            case BOMRuleCategories.BomSetByQuantity:
            case BOMRuleCategories.BomSetByDescription:
               if (action.TargetPartID > 0)
               {
                  cbxPart.SelectedValue = action.TargetPartID.ToString();
               }
               else
               {
                  if (AllowBlankPart == true)
                  {
                     cbxPart.SelectedValue = "-1";
                  }
                  else
                  {
                     cbxPart.SelectedIndex = -1;
                  }
               }
               break;
         }
         

         // The instruction and routing code selections are loaded for every category, not only the
         // one whose panel is visible, so hidden combo boxes still reflect the stored IDs. An ID
         // of 0 or less counts as no value.
         if (action.TargetAssmInstrID > 0)
         {
            cbxAssemblyInstruction.SelectedValue = action.TargetAssmInstrID.ToString();
         }
         else
         {
            if (AllowBlankAssemblyInstruction == true)
            {
               cbxAssemblyInstruction.SelectedValue = "-1";
            }
            else
            {
               cbxAssemblyInstruction.SelectedIndex = -1;
            }
         }

         if (action.TargetPartInstrID > 0)
         {
            cbxPartInstruction.SelectedValue = action.TargetPartInstrID.ToString();
         }
         else
         {
            if (AllowBlankPartInstruction == true)
            {
               cbxPartInstruction.SelectedValue = "-1";
            }
            else
            {
               cbxPartInstruction.SelectedIndex = -1;
            }
         }

         if (action.TargetRoutingCodeID > 0)
         {
            cbxRoutingCodes.SelectedValue = action.TargetRoutingCodeID.ToString();
         }
         else
         {
            if (AllowBlankRoutingCodes == true)
            {
               cbxRoutingCodes.SelectedValue = "-1";
            }
            else
            {
               cbxRoutingCodes.SelectedIndex = -1;
            }
         }
         #endregion

         // The flag is cleared once read, so the locking applies only to this one load; the next
         // call to this method leaves every combo box enabled unless the flag is set again first.
         this.cbxAssembly.Enabled = this.cbxPart.Enabled = this.cbxAssemblyInstruction.Enabled = this.cbxPartInstruction.Enabled = this.cbxRoutingCodes.Enabled = true;
         if(PKRuleViewUtility.LockPrimaryBomTarget)
         {
            PKRuleViewUtility.LockPrimaryBomTarget = false;
            switch (bomCat)
            {
               case BOMRuleCategories.Assembly:
                  this.cbxAssembly.Enabled = false;
                  break;
               case BOMRuleCategories.Part:
               case BOMRuleCategories.BomSetByHasPart:
               case BOMRuleCategories.BomSetByQuantity:
               case BOMRuleCategories.BomSetByDescription:
                  this.cbxPart.Enabled = false;
                  break;
               case BOMRuleCategories.AssemblyInstruction:
               case BOMRuleCategories.BomSetByAssemblyInstruction:
                  this.cbxAssemblyInstruction.Enabled = false;
                  break;
               case BOMRuleCategories.PartInstruction:
               case BOMRuleCategories.BomSetByPartInstruction:
                  this.cbxPartInstruction.Enabled = false;
                  break;
               case BOMRuleCategories.BomSetByRoutingCode:
                  this.cbxRoutingCodes.Enabled = false;
                  break;
            }

         }
        
         return bRetVal;
      }

      /// <summary>
      /// Handles saving the UI to the rule definition
      /// </summary>
      /// <param name="SourceRuleDef"></param>
      /// <returns></returns>
      public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
      {
         bool bRetVal = true;

         // As in LoadRuleDetails, this relies on ActionInformation being a BOMRuleAction;
         // otherwise action is null.
         BOMRuleAction action = SourceRuleDef.ActionInformation as BOMRuleAction;

         // set the properties based on which target values are needed for the current rule
         switch (BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDef.RuleType))
         {
            case BOMRuleCategories.Assembly:
               if (cbxAssembly.SelectedValue != null)
               {
                  // If the "-Any-" row is chosen, its Value "-1" is parsed, so the stored ID
                  // becomes -1, which LoadRuleDetails treats as no value because it is not greater
                  // than 0.
                  action.TargetAssemblyID = int.Parse(cbxAssembly.SelectedValue.ToString());
                  // The display text is taken from the selected pair's Key, so the stored object
                  // carries the name the user saw, for example "-Any-" when the blank row is
                  // selected.
                  action.TargetAssembly = new BOMAssembly(action.TargetAssemblyID, ((KeyValuePair<string, string>)cbxAssembly.SelectedItem).Key);
               }
               break;
            case BOMRuleCategories.AssemblyInstruction:
            case BOMRuleCategories.BomSetByAssemblyInstruction:
               if (cbxAssemblyInstruction.SelectedValue != null)
               {
                  action.TargetAssmInstrID = int.Parse(cbxAssemblyInstruction.SelectedValue.ToString());
                  action.TargetAssmInstr = new BOMInstruction(action.TargetAssmInstrID, ((KeyValuePair<string, string>)cbxAssemblyInstruction.SelectedItem).Key);
               }
               break;
            case BOMRuleCategories.Part:
            case BOMRuleCategories.BomSetByHasPart:
            case BOMRuleCategories.BomSetByQuantity:
            case BOMRuleCategories.BomSetByDescription:
               if (cbxPart.SelectedValue != null)
               {
                  action.TargetPartID = int.Parse(cbxPart.SelectedValue.ToString());
                  action.TargetPart = new BOMPart(action.TargetPartID, ((KeyValuePair<string, string>)cbxPart.SelectedItem).Key);
               }
               break;
            case BOMRuleCategories.PartInstruction:
            case BOMRuleCategories.BomSetByPartInstruction:
               if (cbxPartInstruction.SelectedValue != null)
               {
                  action.TargetPartInstrID = int.Parse(cbxPartInstruction.SelectedValue.ToString());
                  action.TargetPartInstr = new BOMInstruction(action.TargetPartInstrID, ((KeyValuePair<string, string>)cbxPartInstruction.SelectedItem).Key);
               }
               break;
            case BOMRuleCategories.BomSetByRoutingCode:
               if (cbxRoutingCodes.SelectedValue != null)
               {
                  action.TargetRoutingCodeID = int.Parse(cbxRoutingCodes.SelectedValue.ToString());
                  action.TargetRoutingCode = new BOMRoutingCode(action.TargetRoutingCodeID, ((KeyValuePair<string, string>)cbxRoutingCodes.SelectedItem).Key);
               }
               break;
         }


         return bRetVal;
      }
      #endregion
   }
}
