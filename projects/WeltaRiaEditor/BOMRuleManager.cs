/*
 * Defines the data holders and lookups for bill-of-materials (BOM) rules. BOMRuleAction keeps, for
 * each kind of target, an ID next to the resolved object. The typed list classes each add a linear
 * FindByID. BOMHelperFunctions maps between simple rule types, the three target types (Window,
 * Wrapping, Mull) and the ten rule categories. It also checks lookup tables against a rule's
 * target type, using GetBOMRuleTargetType and IsRangeBOMLookupTableType and recursing into nested
 * lookup tables. The file ends with plain search-result classes and small structs whose ToString
 * returns their name text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml.Serialization;

using PKTools2015.Classes.BusinessLogic.BOM.Managers;
using PKTools2015.Classes.BusinessLogic.Rules.Managers;

using WeltaRiaEditor.PKToolsBusinessLogic;


using WeltaRiaEditor.CommonLibrary.Classes;
using WeltaRiaEditor.CommonLibrary.Interfaces;
using WeltaRiaEditor.CommonLibrary.Enums;
using WeltaRiaEditor.CommonLibrary.Globalization;


namespace WeltaRiaEditor
{
	/// <summary>
	/// Rule action that stores each target both as an integer ID and as the object it refers to.
	/// Nothing in this class derives one from the other, so whoever fills the object must keep each
	/// pair consistent. Neither Copy nor DeepCopy transfers BomRuleActionID, TrueTargetName or
	/// TrueTargetID, so after a copy those keep the destination's own values.
	/// </summary>
	public class BOMRuleAction : ActionInformation
	{
		/// <summary>
		/// Its value, 0, is the same as the initial value given to every ID field in this class,
		/// including CustomValueFunctionID.
		/// </summary>
		public const int CUSTOM_FUNCTION_NOTSPECIFIED = 0;

		/// <summary>
		/// Both IDs start at 0, the same value as CUSTOM_FUNCTION_NOTSPECIFIED.
		/// </summary>
		public int BomRuleActionID = 0,

				   TargetAssemblyID = 0;
		/// <summary>
		/// Starts null and is assigned independently of TargetAssemblyID. The same ID-plus-object
		/// pattern repeats for every target field below.
		/// </summary>
		public BOMAssembly TargetAssembly = null;

		public int TargetAssmInstrID = 0;
		public BOMInstruction TargetAssmInstr = null;

		public int TargetPartID = 0;
		public BOMPart TargetPart = null;

		public int TargetPartInstrID = 0;
		public BOMInstruction TargetPartInstr = null;

		public int TargetRoutingCodeID = 0;
		public BOMRoutingCode TargetRoutingCode = null;

		public int CustomValueFunctionID = 0;
		public CustomFunction CustomValueFunction = null;

		public int VirtualFunctionID = 0;
		public BOMVirtualFunction VirtualFunction = null;
		/// <summary>
		/// Stays null until assigned; Copy and DeepCopy pass the array reference along rather than
		/// its elements.
		/// </summary>
		public string[] VirtualFunctionArgs = null;

		public string StandardValue = null;
		/// <summary>
		/// Has no initializer, so it holds the enum's zero value until set.
		/// </summary>
		public RoundingDirectionsApplication RoundingDirection;
		/// <summary>
		/// Starts at 0.0; this class never reads it, it only stores and copies it.
		/// </summary>
		public double RoundingPrecision = 0.0;

		public int LookupTableID = 0;
		public RuleLookup LookupTable = null;


		/// <summary>
		/// Not touched by Copy or DeepCopy, so these two fields must be set separately on each
		/// instance.
		/// </summary>
		public string TrueTargetName = String.Empty;
		public int TrueTargetID = 0;



		/// <summary>
		/// Copies the base state first and then every target pair, StandardValue, the rounding
		/// settings and the lookup table. SourceObject is cast with as, so a source that is not a
		/// BOMRuleAction yields null and the first field read throws NullReferenceException. Object
		/// fields are assigned by reference, so source and destination then share the same
		/// assembly, part, instruction, lookup and other objects.
		/// </summary>
		public override void Copy(ActionInformation SourceObject)
		{
			base.Copy(SourceObject);

			BOMRuleAction SourceRuleAction = SourceObject as BOMRuleAction;

			this.TargetAssemblyID = SourceRuleAction.TargetAssemblyID;
			this.TargetAssembly = SourceRuleAction.TargetAssembly;

			this.TargetAssmInstrID = SourceRuleAction.TargetAssmInstrID;
			this.TargetAssmInstr = SourceRuleAction.TargetAssmInstr;

			this.TargetPartID = SourceRuleAction.TargetPartID;
			this.TargetPart = SourceRuleAction.TargetPart;

			this.TargetPartInstrID = SourceRuleAction.TargetPartInstrID;
			this.TargetPartInstr = SourceRuleAction.TargetPartInstr;

			this.TargetRoutingCodeID = SourceRuleAction.TargetRoutingCodeID;
			this.TargetRoutingCode = SourceRuleAction.TargetRoutingCode;

			this.CustomValueFunctionID = SourceRuleAction.CustomValueFunctionID;
			this.CustomValueFunction = SourceRuleAction.CustomValueFunction;

			this.VirtualFunctionID = SourceRuleAction.VirtualFunctionID;
			this.VirtualFunction = SourceRuleAction.VirtualFunction;
			// Only the array reference is assigned, so changing an element through either action
			// is seen by both.
			this.VirtualFunctionArgs = SourceRuleAction.VirtualFunctionArgs;

			this.StandardValue = SourceRuleAction.StandardValue;
			this.RoundingDirection = SourceRuleAction.RoundingDirection;
			this.RoundingPrecision = SourceRuleAction.RoundingPrecision;

			this.LookupTableID = SourceRuleAction.LookupTableID;
			this.LookupTable = SourceRuleAction.LookupTable;
		}

		/// <summary>
		/// Runs base.DeepCopy and then assigns exactly the same fields, in the same way, as Copy.
		/// As a result, the target objects, the lookup table and the argument array are shared with
		/// the source, and the two methods differ only in what their base calls do.
		/// </summary>
		public override void DeepCopy(ActionInformation SourceObject)
		{
			base.DeepCopy(SourceObject);

			BOMRuleAction SourceRuleAction = SourceObject as BOMRuleAction;

			this.TargetAssemblyID = SourceRuleAction.TargetAssemblyID;
			this.TargetAssembly = SourceRuleAction.TargetAssembly;

			this.TargetAssmInstrID = SourceRuleAction.TargetAssmInstrID;
			this.TargetAssmInstr = SourceRuleAction.TargetAssmInstr;

			this.TargetPartID = SourceRuleAction.TargetPartID;
			this.TargetPart = SourceRuleAction.TargetPart;

			this.TargetPartInstrID = SourceRuleAction.TargetPartInstrID;
			this.TargetPartInstr = SourceRuleAction.TargetPartInstr;

			this.TargetRoutingCodeID = SourceRuleAction.TargetRoutingCodeID;
			this.TargetRoutingCode = SourceRuleAction.TargetRoutingCode;

			this.CustomValueFunctionID = SourceRuleAction.CustomValueFunctionID;
			this.CustomValueFunction = SourceRuleAction.CustomValueFunction;

			this.VirtualFunctionID = SourceRuleAction.VirtualFunctionID;
			this.VirtualFunction = SourceRuleAction.VirtualFunction;
			this.VirtualFunctionArgs = SourceRuleAction.VirtualFunctionArgs;

			this.StandardValue = SourceRuleAction.StandardValue;
			this.RoundingDirection = SourceRuleAction.RoundingDirection;
			this.RoundingPrecision = SourceRuleAction.RoundingPrecision;

			this.LookupTableID = SourceRuleAction.LookupTableID;
			this.LookupTable = SourceRuleAction.LookupTable;
		}

		/// <summary>
		/// Assembly is pinned to 0 and the rest follow in declaration order, so Instruction is 1,
		/// Part 2, RoutingCode 3, LookUpTable 4, CustomFunction 5 and BaseUnit 6. Reordering or
		/// inserting members shifts these numbers.
		/// </summary>
		public enum BOMRecordTypes
		{
			Assembly=0,
			Instruction,
			Part,
			RoutingCode,
			LookUpTable,
			CustomFunction,
			BaseUnit
		}

	}


	/// <summary>
	/// Groups the reference lists a BOM rule can point to, with one list per kind of record and
	/// separate lists for custom condition functions and custom value functions. Every field is
	/// null after construction, so any code that reads one must check it or fill it first.
	/// </summary>
	public class BOMSupportRecords
	{
		public BOMBaseUnitList BaseUnits;
		public BOMAssemblyList Assemblies;
		public BOMInstructionList Instructions;
		public BOMPartList Parts;
		public BOMRoutingCodeList RCodes;
		public CustomFunctionList CustomConditions;
		public CustomFunctionList CustomValues;
		public BOMVirtualFunctionList VirutalFunctions;

		public RuleLookupList LookupTables;

		/// <summary>
		/// Sets each list to null explicitly, which matches the default for reference fields.
		/// </summary>
		public BOMSupportRecords()
		{
			this.BaseUnits = null;
			this.Assemblies = null;
			this.Instructions = null;
			this.Parts = null;
			this.RCodes = null;
			this.VirutalFunctions = null;
			this.CustomConditions = null;
			this.CustomValues = null;
			this.LookupTables = null;
		}
	}

	/// <summary>
	/// List of base units with a lookup by ID; the constructors only forward to List&lt;T&gt;.
	/// </summary>
	public class BOMBaseUnitList:List<BOMBaseUnit>
	{
		public BOMBaseUnitList() : base()
		{
			
		}

		public BOMBaseUnitList(int capacity)
			: base(capacity)
		{

		}

		public BOMBaseUnitList(IEnumerable<BOMBaseUnit> collection) : base(collection)
		{
			
		}

		/// <summary>
		/// Scans in list order and returns the first item whose ID matches, or null if none does.
		/// With duplicate IDs the earliest one wins, and the cost grows linearly with the list
		/// size.
		/// </summary>
		public BOMBaseUnit FindByID(int ID)
		{
			foreach (BOMBaseUnit item in this)
			{
				if (item.ID == ID)
					return item;
			}

			return null;
		}
	}

	/// <summary>
	/// List of assemblies with the same linear lookup by ID.
	/// </summary>
	public class BOMAssemblyList : List<BOMAssembly>
	{
		public BOMAssemblyList()
			: base()
		{

		}

		public BOMAssemblyList(int capacity)
			: base(capacity)
		{

		}

		public BOMAssemblyList(IEnumerable<BOMAssembly> collection): base(collection)
		{
			
		}

		/// <summary>
		/// Returns the first assembly with a matching ID, or null; an empty list always yields
		/// null.
		/// </summary>
		public BOMAssembly FindByID(int ID)
		{
			foreach (BOMAssembly item in this)
			{
				if (item.ID == ID)
					return item;
			}

			return null;
		}
	}

	/// <summary>
	/// List of instructions with a linear lookup by ID.
	/// </summary>
	public class BOMInstructionList : List<BOMInstruction>
	{
		public BOMInstructionList()
			: base()
		{

		}

		public BOMInstructionList(int capacity)
			: base(capacity)
		{

		}

		public BOMInstructionList(IEnumerable<BOMInstruction> collection) : base(collection)
		{
			
		}

		/// <summary>
		/// Returns the first instruction with a matching ID in list order, or null.
		/// </summary>
		public BOMInstruction FindByID(int ID)
		{
			foreach (BOMInstruction item in this)
			{
				if (item.ID == ID)
					return item;
			}

			return null;
		}
	}

	/// <summary>
	/// List of parts with a linear lookup by ID.
	/// </summary>
	public class BOMPartList : List<BOMPart>
	{
		public BOMPartList()
			: base()
		{

		}

		public BOMPartList(int capacity)
			: base(capacity)
		{

		}

		public BOMPartList(IEnumerable<BOMPart> collection) : base(collection)
		{
			
		}

		/// <summary>
		/// Returns the first part with a matching ID in list order, or null.
		/// </summary>
		public BOMPart FindByID(int ID)
		{
			foreach (BOMPart item in this)
			{
				if (item.ID == ID)
					return item;
			}

			return null;
		}
	}

	/// <summary>
	/// List of routing codes with a linear lookup by ID.
	/// </summary>
	public class BOMRoutingCodeList : List<BOMRoutingCode>
	{
		public BOMRoutingCodeList()
			: base()
		{

		}

		public BOMRoutingCodeList(int capacity)
			: base(capacity)
		{

		}

		public BOMRoutingCodeList(IEnumerable<BOMRoutingCode> collection)
			: base(collection)
		{

		}

		/// <summary>
		/// Returns the first routing code with a matching ID in list order, or null.
		/// </summary>
		public BOMRoutingCode FindByID(int ID)
		{
			foreach (BOMRoutingCode item in this)
			{
				if (item.ID == ID)
					return item;
			}

			return null;
		}
	}

	/// <summary>
	/// Holds an ID with two name strings; the constructor copies the three values as given, without
	/// checks.
	/// </summary>
	public class BOMVirtualFunction
	{
		public int ID;
		public string Name;
		public string FunctionName;

		public BOMVirtualFunction(int ID, string Name, string FunctionName)
		{
			this.ID = ID;
			this.Name = Name;
			this.FunctionName = FunctionName;
		}
	}

	/// <summary>
	/// List of virtual functions with a linear lookup by ID.
	/// </summary>
	public class BOMVirtualFunctionList : List<BOMVirtualFunction>
	{
		public BOMVirtualFunctionList():base()
		{
			
		}

		public BOMVirtualFunctionList(int capacity): base(capacity)
		{
			
		}

		public BOMVirtualFunctionList(IEnumerable<BOMVirtualFunction> collection): base(collection)
		{
			
		}

		/// <summary>
		/// Returns the first virtual function with a matching ID in list order, or null.
		/// </summary>
		public BOMVirtualFunction FindByID(int ID)
		{
			foreach (BOMVirtualFunction item in this)
			{
				if (item.ID == ID)
					return (item);
			}

			return null;
		}

	}

	/// <summary>
	/// Stateless mappings between SimpleRuleTypes, BOMRuleTargetTypesFlags and BOMRuleCategories,
	/// plus the check of a lookup table against a rule. IsBOMSimpleRuleType, GetBOMRuleCategory and
	/// GetBOMRuleTargetType must accept the same 30 rule types. A type added to one of them must be
	/// added to the other two, and to GetBOMSimpleRuleTypes, or the methods that throw will reject
	/// it.
	/// </summary>
	public static class BOMHelperFunctions
	{
		/// <summary>
		/// Rules of Thumb.
		///
		/// 1. Lookup Tables of the range types (BOMLookupType.DimensionRange, BOMLookupType.MullLengthRange, BOMLookupType.MullThicknessRange) must
		/// have only one column. This allows the code to be simplified greatly. See below as well.
		/// 
		/// 2. Lookup Tables of the list types (BOMLookupType.MultiColumn) may contain one or more columns. If more than one column is specified each
		/// lookup will need all columns to match in order to be considered a match. All column values are cumulative (AND).]
		/// 
		/// 3. Lookup Tables with columns that reference a mull (or certain Simple Rule Questions) may not be referenced by rules that are not 
		/// associated with the mull. This will also apply to references to nested tables. Mull references cascade down.
		///
		/// </summary>
		/// <param name="bomLookup"></param>
		/// <param name="bomRuleDef"></param>
		/// <param name="errorMessage"></param>
		public static void CheckBOMRuleLookupValidity(RuleLookup bomLookup, RuleDefinition bomRuleDef, out string errorMessage)
		{
			// A null message on return means the table passed; every failure path leaves a
			// non-null text in errorMessage.
			errorMessage = null;
			
			SimpleRuleTypes ruleType = bomRuleDef.RuleType;

			// GetBOMRuleTargetType throws for any rule type outside the 30 BOM types, so
			// bomRuleDef must already hold a BOM rule type.
			bool isMullRule = (GetBOMRuleTargetType(ruleType) == BOMRuleTargetTypesFlags.Mull);

			bool foundInvalidColumn = false;


			// For range tables the columns are not inspected at all; only the table type is
			// checked. A MullLengthRange or MullThicknessRange table fails for a Window or
			// Wrapping rule, while a DimensionRange table passes for every target type.
			if (IsRangeBOMLookupTableType(bomLookup.BOMLookupType))
			{
				foundInvalidColumn = (!isMullRule && ((bomLookup.BOMLookupType == BOMRuleLookupTypes.MullLengthRange) || (bomLookup.BOMLookupType == BOMRuleLookupTypes.MullThicknessRange)));
			}
			else
			{
				// An empty column list only sets errorMessage. foundInvalidColumn stays false, so
				// the mull message at the end cannot replace this one.
				if (bomLookup.Columns.Count == 0)
				{
					errorMessage = "No columns have been specified for a lookup tables. BOM_LookupTables ID " + bomLookup.ID.ToString() + ". Rule: " + bomRuleDef.RuleID.ToString();
				}
				else
				{

					//Verify that this rule does not contain columns that range outside the intended rule
					//i.e. no cross walking between rule types

					foreach (RuleLookupColumn column in bomLookup.Columns)
					{
						// Column types not listed here leave foundInvalidColumn as it was, which
						// can only be false here because the loop exits as soon as it turns true.
						switch (column.ColumnType)
						{
							case RuleLookupColumnTypes.MullValue:
							case RuleLookupColumnTypes.MullLength:
							case RuleLookupColumnTypes.MullThickness:
							case RuleLookupColumnTypes.MullOption:
							case RuleLookupColumnTypes.MullOrientation:
							case RuleLookupColumnTypes.MullType:
								foundInvalidColumn = (!isMullRule);
								break;

							case RuleLookupColumnTypes.SimpleRuleQuestion:
								// A question column counts as a mull reference only for these two
								// question types; other question types pass for any rule.
								if (column.SRQ.Type == SimpleRuleQuestionTypes.ExtensibleMullQuestion || column.SRQ.Type == SimpleRuleQuestionTypes.MullValue)
								{
									foundInvalidColumn = (!isMullRule);
								}

								break;

							case RuleLookupColumnTypes.RuleLookup:
								RuleLookup nestedLookupTableRef = column.RangeLookup;
								// A nested-table column whose RangeLookup is null gets its own
								// message naming the column ID.
								if (nestedLookupTableRef == null)
								{
									errorMessage = "The lookup table record is missing for one of the rules. BOM_LookupColumns ID " + column.ID.ToString() + ". Rule " + bomRuleDef.RuleID.ToString() + ".";
								}
								else
								{
									// The nested check runs against the same rule, so a mull
									// column anywhere down the chain fails a non-mull rule. It
									// writes straight into this call's errorMessage, and the
									// non-null result then ends the loop below. Its message names
									// the nested table's ID, not this one's.
									CheckBOMRuleLookupValidity(nestedLookupTableRef, bomRuleDef, out errorMessage);
								}

								break;
						}

						// Stops at the first problem, so at most one message is reported and later
						// columns are not examined.
						if (errorMessage != null || foundInvalidColumn)
							break;
					}
				}
			}


			// foundInvalidColumn and errorMessage are never both set by the steps above, so this
			// message replaces nothing. For a non-mull rule with a MullLength column in table 12,
			// it names table 12 and the rule's ID.
			if(foundInvalidColumn)
				errorMessage = "Mull references are not allowed for rule type: " + ruleType.ToString() + ". Referenced table " + bomLookup.ID.ToString() + " contains mull information. Rule: " + bomRuleDef.RuleID.ToString() + ".";
		}


		/// <summary>
		/// Returns true for exactly 30 rule types: the same ten categories for each of the Window,
		/// Wrapping and Mull targets. Every other value, including NotSet, returns false.
		/// </summary>
		public static bool IsBOMSimpleRuleType(SimpleRuleTypes SimpleRuleType)
		{
			switch (SimpleRuleType)
			{
                case SimpleRuleTypes.WindowAssemblyExclusion:
                case SimpleRuleTypes.WrappingAssemblyExclusion:
                case SimpleRuleTypes.WindowAssmInstrExclusion:
                case SimpleRuleTypes.WrappingAssmInstrExclusion:
                case SimpleRuleTypes.WindowPartExclusion:
                case SimpleRuleTypes.WrappingPartExclusion:
                case SimpleRuleTypes.WindowPartInstrExclusion:
                case SimpleRuleTypes.WrappingPartInstrExclusion:
                case SimpleRuleTypes.WindowRoutingCodeExclusion:
                case SimpleRuleTypes.WrappingRoutingCodeExclusion:
                case SimpleRuleTypes.WindowAssmInstrValue:
                case SimpleRuleTypes.WrappingAssmInstrValue:
                case SimpleRuleTypes.WindowPartValue:
                case SimpleRuleTypes.WrappingPartValue:                
                case SimpleRuleTypes.WindowPartCode:
                case SimpleRuleTypes.WrappingPartCode:
                case SimpleRuleTypes.WindowPartInstrValue:
                case SimpleRuleTypes.WrappingPartInstrValue:
                case SimpleRuleTypes.MullAssemblyExclusion:
                case SimpleRuleTypes.MullAssmInstrExclusion:
                case SimpleRuleTypes.MullPartExclusion:
                case SimpleRuleTypes.MullPartInstrExclusion:
                case SimpleRuleTypes.MullRoutingCodeExclusion:
                case SimpleRuleTypes.MullAssmInstrValue:
                case SimpleRuleTypes.MullPartValue:                
                case SimpleRuleTypes.MullPartCode:
                case SimpleRuleTypes.MullPartInstrValue:
                case SimpleRuleTypes.WindowPartWarehouseLocation:
                case SimpleRuleTypes.WrappingPartWarehouseLocation:
                case SimpleRuleTypes.MullPartWarehouseLocation:
					return true;

				default:
					return false;
			}
		}

		/// <summary>
		/// Yields all 30 BOM types, grouped as Window, then Wrapping, then Mull.
		/// </summary>
		public static IEnumerable<SimpleRuleTypes> GetBOMSimpleRuleTypes()
		{
			foreach (SimpleRuleTypes simpleRuleType in GetBOMSimpleRuleTypes(true, true, BOMRuleTargetTypesFlags.All))
			{
				yield return simpleRuleType;
			}
		}

		/// <summary>
		/// Each target flag is tested separately, so a combined value such as Window|Mull yields
		/// both groups in the order Window, Wrapping, Mull. Within a group the order is fixed and
		/// interleaves exclusions and values the same way GetBOMRuleCategories does. With both
		/// bools false, or with no matching flag, nothing is yielded. For example,
		/// IncludeExclusions only with Mull yields five types, starting with MullAssemblyExclusion
		/// and ending with MullRoutingCodeExclusion.
		/// </summary>
		public static IEnumerable<SimpleRuleTypes> GetBOMSimpleRuleTypes(bool IncludeExclusions, bool IncludeValues, BOMRuleTargetTypesFlags TargetTypes)
		{
			if ((TargetTypes & BOMRuleTargetTypesFlags.Window) == BOMRuleTargetTypesFlags.Window)
			{
				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WindowAssemblyExclusion;
					yield return SimpleRuleTypes.WindowAssmInstrExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.WindowAssmInstrValue;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WindowPartExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.WindowPartCode;
					yield return SimpleRuleTypes.WindowPartValue;
					yield return SimpleRuleTypes.WindowPartWarehouseLocation;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WindowPartInstrExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.WindowPartInstrValue;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WindowRoutingCodeExclusion;
				}
			}

			if ((TargetTypes & BOMRuleTargetTypesFlags.Wrapping) == BOMRuleTargetTypesFlags.Wrapping)
			{
				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WrappingAssemblyExclusion;
					yield return SimpleRuleTypes.WrappingAssmInstrExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.WrappingAssmInstrValue;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WrappingPartExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.WrappingPartCode;
					yield return SimpleRuleTypes.WrappingPartValue;
					yield return SimpleRuleTypes.WrappingPartWarehouseLocation;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WrappingPartInstrExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.WrappingPartInstrValue;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.WrappingRoutingCodeExclusion;
				}
			}

			if ((TargetTypes & BOMRuleTargetTypesFlags.Mull) == BOMRuleTargetTypesFlags.Mull)
			{
				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.MullAssemblyExclusion;
					yield return SimpleRuleTypes.MullAssmInstrExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.MullAssmInstrValue;
				}

				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.MullPartExclusion;
				}

				if (IncludeValues)
				{
					yield return SimpleRuleTypes.MullPartCode;
					yield return SimpleRuleTypes.MullPartValue;
					yield return SimpleRuleTypes.MullPartWarehouseLocation;
				}


				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.MullPartInstrExclusion;
				}


				if (IncludeValues)
				{
					yield return SimpleRuleTypes.MullPartInstrValue;
				}


				if (IncludeExclusions)
				{
					yield return SimpleRuleTypes.MullRoutingCodeExclusion;
				}
			}
		}

		/// <summary>
		/// Yields up to ten categories in the same order as each target group of
		/// GetBOMSimpleRuleTypes. Exclusions alone give five, values alone give five, and both
		/// false give none.
		/// </summary>
		public static IEnumerable<BOMRuleCategories> GetBOMRuleCategories(bool IncludeExclusions, bool IncludeValues)
		{
			if (IncludeExclusions)
			{
				yield return BOMRuleCategories.AssemblyExclusion;
				yield return BOMRuleCategories.AssemblyInstructionExclusion;
			}

			if (IncludeValues)
			{
				yield return BOMRuleCategories.AssemblyInstructionValue;
			}

			if (IncludeExclusions)
			{
				yield return BOMRuleCategories.PartExclusion;
			}

			if (IncludeValues)
			{
				yield return BOMRuleCategories.PartCode;
				yield return BOMRuleCategories.PartValue;
				yield return BOMRuleCategories.PartWarehouseLocation;
			}

			if (IncludeExclusions)
			{
				yield return BOMRuleCategories.PartInstructionExclusion;
			}

			if (IncludeValues)
			{
				yield return BOMRuleCategories.PartInstructionValue;
			}

			if (IncludeExclusions)
			{
				yield return BOMRuleCategories.RoutingCodeExclusion;
			}
		}

		/// <summary>
		/// Folds the Window, Wrapping and Mull variant of a rule into one shared category. Any
		/// other rule type throws, so the initial NotSet value is never returned.
		/// </summary>
		public static BOMRuleCategories GetBOMRuleCategory(SimpleRuleTypes SimpleRuleType)
		{
			BOMRuleCategories retBOMRuleCategory = BOMRuleCategories.NotSet;

			switch (SimpleRuleType)
			{
				case SimpleRuleTypes.WindowAssemblyExclusion:
				case SimpleRuleTypes.WrappingAssemblyExclusion:
				case SimpleRuleTypes.MullAssemblyExclusion:
					retBOMRuleCategory = BOMRuleCategories.AssemblyExclusion;
					break;

				case SimpleRuleTypes.WindowAssmInstrExclusion:
				case SimpleRuleTypes.WrappingAssmInstrExclusion:
				case SimpleRuleTypes.MullAssmInstrExclusion:
					retBOMRuleCategory = BOMRuleCategories.AssemblyInstructionExclusion;
					break;

				case SimpleRuleTypes.WindowAssmInstrValue:
				case SimpleRuleTypes.WrappingAssmInstrValue:
				case SimpleRuleTypes.MullAssmInstrValue:
					retBOMRuleCategory = BOMRuleCategories.AssemblyInstructionValue;
					break;

				case SimpleRuleTypes.WindowPartExclusion:
				case SimpleRuleTypes.WrappingPartExclusion:
				case SimpleRuleTypes.MullPartExclusion:
					retBOMRuleCategory = BOMRuleCategories.PartExclusion;
					break;

				case SimpleRuleTypes.WindowPartCode:
				case SimpleRuleTypes.WrappingPartCode:
				case SimpleRuleTypes.MullPartCode:
					retBOMRuleCategory = BOMRuleCategories.PartCode;
					break;

				case SimpleRuleTypes.WindowPartValue:
				case SimpleRuleTypes.WrappingPartValue:
				case SimpleRuleTypes.MullPartValue:
					retBOMRuleCategory = BOMRuleCategories.PartValue;
					break;

				case SimpleRuleTypes.WindowPartInstrExclusion:
				case SimpleRuleTypes.WrappingPartInstrExclusion:
				case SimpleRuleTypes.MullPartInstrExclusion:
					retBOMRuleCategory = BOMRuleCategories.PartInstructionExclusion;
					break;

				case SimpleRuleTypes.WindowPartInstrValue:
				case SimpleRuleTypes.WrappingPartInstrValue:
				case SimpleRuleTypes.MullPartInstrValue:
					retBOMRuleCategory = BOMRuleCategories.PartInstructionValue;
					break;

				case SimpleRuleTypes.WindowRoutingCodeExclusion:
				case SimpleRuleTypes.WrappingRoutingCodeExclusion:
				case SimpleRuleTypes.MullRoutingCodeExclusion:
					retBOMRuleCategory = BOMRuleCategories.RoutingCodeExclusion;
					break;

				case SimpleRuleTypes.WindowPartWarehouseLocation:
				case SimpleRuleTypes.WrappingPartWarehouseLocation:
				case SimpleRuleTypes.MullPartWarehouseLocation:
					retBOMRuleCategory = BOMRuleCategories.PartWarehouseLocation;
					break;

				default:
					throw new Exception("Invalid BOM Generator Simple Rule Type");
			}

			return retBOMRuleCategory;
		}

		/// <summary>
		/// Reverses GetBOMRuleCategory for a single target. Only the exact Window, Wrapping or Mull
		/// value matches, so a combined flag such as All, or a category of NotSet, leaves NotSet in
		/// place and throws. For example, Mull with PartCode gives MullPartCode.
		/// </summary>
		public static SimpleRuleTypes GetBOMSimpleRuleType(BOMRuleTargetTypesFlags BOMRuleTargetType, BOMRuleCategories BOMRuleCategory)
		{
			SimpleRuleTypes retSimpleRuleType = SimpleRuleTypes.NotSet;

			switch (BOMRuleTargetType)
			{
				case BOMRuleTargetTypesFlags.Window:
					switch (BOMRuleCategory)
					{
						case BOMRuleCategories.AssemblyExclusion:
							retSimpleRuleType = SimpleRuleTypes.WindowAssemblyExclusion;
							break;

						case BOMRuleCategories.AssemblyInstructionExclusion:
							retSimpleRuleType = SimpleRuleTypes.WindowAssmInstrExclusion;
							break;

						case BOMRuleCategories.AssemblyInstructionValue:
							retSimpleRuleType = SimpleRuleTypes.WindowAssmInstrValue;
							break;

						case BOMRuleCategories.PartCode:
							retSimpleRuleType = SimpleRuleTypes.WindowPartCode;
							break;

						case BOMRuleCategories.PartExclusion:
							retSimpleRuleType = SimpleRuleTypes.WindowPartExclusion;
							break;

						case BOMRuleCategories.PartInstructionExclusion:
							retSimpleRuleType = SimpleRuleTypes.WindowPartInstrExclusion;
							break;

						case BOMRuleCategories.PartInstructionValue:
							retSimpleRuleType = SimpleRuleTypes.WindowPartInstrValue;
							break;

						case BOMRuleCategories.PartValue:
							retSimpleRuleType = SimpleRuleTypes.WindowPartValue;
							break;

						case BOMRuleCategories.RoutingCodeExclusion:
							retSimpleRuleType = SimpleRuleTypes.WindowRoutingCodeExclusion;
							break;

						case BOMRuleCategories.PartWarehouseLocation:
							retSimpleRuleType = SimpleRuleTypes.WindowPartWarehouseLocation;
							break;
					}
					break;

				case BOMRuleTargetTypesFlags.Wrapping:
					switch (BOMRuleCategory)
					{
						case BOMRuleCategories.AssemblyExclusion:
							retSimpleRuleType = SimpleRuleTypes.WrappingAssemblyExclusion;
							break;

						case BOMRuleCategories.AssemblyInstructionExclusion:
							retSimpleRuleType = SimpleRuleTypes.WrappingAssmInstrExclusion;
							break;

						case BOMRuleCategories.AssemblyInstructionValue:
							retSimpleRuleType = SimpleRuleTypes.WrappingAssmInstrValue;
							break;

						case BOMRuleCategories.PartCode:
							retSimpleRuleType = SimpleRuleTypes.WrappingPartCode;
							break;

						case BOMRuleCategories.PartExclusion:
							retSimpleRuleType = SimpleRuleTypes.WrappingPartExclusion;
							break;

						case BOMRuleCategories.PartInstructionExclusion:
							retSimpleRuleType = SimpleRuleTypes.WrappingPartInstrExclusion;
							break;

						case BOMRuleCategories.PartInstructionValue:
							retSimpleRuleType = SimpleRuleTypes.WrappingPartInstrValue;
							break;

						case BOMRuleCategories.PartValue:
							retSimpleRuleType = SimpleRuleTypes.WrappingPartValue;
							break;

						case BOMRuleCategories.RoutingCodeExclusion:
							retSimpleRuleType = SimpleRuleTypes.WrappingRoutingCodeExclusion;
							break;

						case BOMRuleCategories.PartWarehouseLocation:
							retSimpleRuleType = SimpleRuleTypes.WrappingPartWarehouseLocation;
							break;
					}
					break;

				case BOMRuleTargetTypesFlags.Mull:
					switch (BOMRuleCategory)
					{
						case BOMRuleCategories.AssemblyExclusion:
							retSimpleRuleType = SimpleRuleTypes.MullAssemblyExclusion;
							break;

						case BOMRuleCategories.AssemblyInstructionExclusion:
							retSimpleRuleType = SimpleRuleTypes.MullAssmInstrExclusion;
							break;

						case BOMRuleCategories.AssemblyInstructionValue:
							retSimpleRuleType = SimpleRuleTypes.MullAssmInstrValue;
							break;

						case BOMRuleCategories.PartCode:
							retSimpleRuleType = SimpleRuleTypes.MullPartCode;
							break;

						case BOMRuleCategories.PartExclusion:
							retSimpleRuleType = SimpleRuleTypes.MullPartExclusion;
							break;

						case BOMRuleCategories.PartInstructionExclusion:
							retSimpleRuleType = SimpleRuleTypes.MullPartInstrExclusion;
							break;

						case BOMRuleCategories.PartInstructionValue:
							retSimpleRuleType = SimpleRuleTypes.MullPartInstrValue;
							break;

						case BOMRuleCategories.PartValue:
							retSimpleRuleType = SimpleRuleTypes.MullPartValue;
							break;

						case BOMRuleCategories.RoutingCodeExclusion:
							retSimpleRuleType = SimpleRuleTypes.MullRoutingCodeExclusion;
							break;

						case BOMRuleCategories.PartWarehouseLocation:
							retSimpleRuleType = SimpleRuleTypes.MullPartWarehouseLocation;
							break;
					}
					break;
			}

			if (retSimpleRuleType == SimpleRuleTypes.NotSet)
			{
				throw new Exception("Invalid BOM Rule Type");
			}

			return retSimpleRuleType;
		}

		/// <summary>
		/// Returns the single target flag encoded in a BOM rule type and throws for any other type.
		/// CheckBOMRuleLookupValidity depends on it to decide whether a rule is a mull rule.
		/// </summary>
		public static BOMRuleTargetTypesFlags GetBOMRuleTargetType(SimpleRuleTypes SimpleRuleType)
		{
			BOMRuleTargetTypesFlags retBOMRuleTargetType = BOMRuleTargetTypesFlags.NotSet;

			switch (SimpleRuleType)
			{
                case SimpleRuleTypes.WindowAssemblyExclusion:
                case SimpleRuleTypes.WindowAssmInstrExclusion:
                case SimpleRuleTypes.WindowPartExclusion:
                case SimpleRuleTypes.WindowPartInstrExclusion:
                case SimpleRuleTypes.WindowRoutingCodeExclusion:
                case SimpleRuleTypes.WindowAssmInstrValue:
                case SimpleRuleTypes.WindowPartValue:
                case SimpleRuleTypes.WindowPartCode:
                case SimpleRuleTypes.WindowPartInstrValue:
                case SimpleRuleTypes.WindowPartWarehouseLocation:
					retBOMRuleTargetType = BOMRuleTargetTypesFlags.Window;
					break;

                case SimpleRuleTypes.WrappingAssemblyExclusion:
                case SimpleRuleTypes.WrappingAssmInstrExclusion:
                case SimpleRuleTypes.WrappingPartExclusion:
                case SimpleRuleTypes.WrappingPartInstrExclusion:
                case SimpleRuleTypes.WrappingRoutingCodeExclusion:
                case SimpleRuleTypes.WrappingAssmInstrValue:
                case SimpleRuleTypes.WrappingPartValue:
                case SimpleRuleTypes.WrappingPartCode:
                case SimpleRuleTypes.WrappingPartInstrValue:
                case SimpleRuleTypes.WrappingPartWarehouseLocation:                
					retBOMRuleTargetType = BOMRuleTargetTypesFlags.Wrapping;
					break;

                case SimpleRuleTypes.MullAssemblyExclusion:
                case SimpleRuleTypes.MullAssmInstrExclusion:
                case SimpleRuleTypes.MullPartExclusion:
                case SimpleRuleTypes.MullPartInstrExclusion:
                case SimpleRuleTypes.MullRoutingCodeExclusion:
                case SimpleRuleTypes.MullAssmInstrValue:
                case SimpleRuleTypes.MullPartValue:
                case SimpleRuleTypes.MullPartCode:
                case SimpleRuleTypes.MullPartInstrValue:
                case SimpleRuleTypes.MullPartWarehouseLocation:                
					retBOMRuleTargetType = BOMRuleTargetTypesFlags.Mull;
					break;

				default:
					throw new Exception("Invalid BOM Generator Simple Rule Type");
			}

			return retBOMRuleTargetType;
		}

		/// <summary>
		/// Yields only the three single-target flags, never NotSet or All, which is the set
		/// GetBOMSimpleRuleType and GetBaseUnitTypeFromBOMRuleTargetType accept.
		/// </summary>
		public static IEnumerable<BOMRuleTargetTypesFlags> GetBOMRuleTargetTypes()
		{
			yield return BOMRuleTargetTypesFlags.Window;
			yield return BOMRuleTargetTypesFlags.Wrapping;
			yield return BOMRuleTargetTypesFlags.Mull;
		}

		/// <summary>
		/// Same three types that IsRangeBOMLookupTableType tests; the two must be changed together.
		/// </summary>
		public static IEnumerable<BOMRuleLookupTypes> GetRangeBOMLookupTableTypes()
		{
			yield return BOMRuleLookupTypes.DimensionRange;
			yield return BOMRuleLookupTypes.MullLengthRange;
			yield return BOMRuleLookupTypes.MullThicknessRange;
		}

		/// <summary>
		/// True for the three range types, which CheckBOMRuleLookupValidity handles without reading
		/// any columns.
		/// </summary>
		public static bool IsRangeBOMLookupTableType(BOMRuleLookupTypes LookupTableType)
		{
			return (LookupTableType == BOMRuleLookupTypes.DimensionRange || LookupTableType == BOMRuleLookupTypes.MullLengthRange || LookupTableType == BOMRuleLookupTypes.MullThicknessRange);
		}

		/// <summary>
		/// Maps Window to 1, Wrapping to 2 and Mull to 7. Any other value, including a combined
		/// flag, throws, so the -1 start value is never returned.
		/// </summary>
		public static int GetBaseUnitTypeFromBOMRuleTargetType(BOMRuleTargetTypesFlags BOMRuleTargetType)
		{
			int baseUnitType = -1;

			switch (BOMRuleTargetType)
			{
				case BOMRuleTargetTypesFlags.Window:
					baseUnitType = 1;
					break;
				case BOMRuleTargetTypesFlags.Wrapping:
					baseUnitType = 2;
					break;
				case BOMRuleTargetTypesFlags.Mull:
					baseUnitType = 7;
					break;
				default:
					throw new Exception("Invalid BOM Rule Target Type");
			}

			return baseUnitType;
		}

		/// <summary>
		/// Goes through GetBOMRuleCategory, so a rule type outside the 30 BOM types throws here
		/// rather than returning an empty name.
		/// </summary>
		public static string GetBOMRuleTargetDisplayName(SimpleRuleTypes ruleType)
		{
			BOMRuleCategories tgtCat = GetBOMRuleCategory(ruleType);

			return GetBOMRuleTargetDisplayName(tgtCat);
		}

		/// <summary>
		/// Exclusion and value categories of the same target share one resource string, for example
		/// PartCode and PartWarehouseLocation both return the Part text. NotSet and any unlisted
		/// category return String.Empty.
		/// </summary>
		public static string GetBOMRuleTargetDisplayName(BOMRuleCategories bomRuleCategory)
		{
			string retStr = string.Empty;

			switch (bomRuleCategory)
			{
				case BOMRuleCategories.AssemblyExclusion:
					retStr = PKToolsBusinessLogic.Strings.Assembly;
					break;
				case BOMRuleCategories.AssemblyInstructionExclusion:
				case BOMRuleCategories.AssemblyInstructionValue:
					retStr = PKToolsBusinessLogic.Strings.AssemblyInstruction;
					break;
				case BOMRuleCategories.PartExclusion:
				case BOMRuleCategories.PartValue:
				case BOMRuleCategories.PartCode:
                case BOMRuleCategories.PartWarehouseLocation:
					retStr = PKToolsBusinessLogic.Strings.Part;
					break;
				case BOMRuleCategories.PartInstructionExclusion:
				case BOMRuleCategories.PartInstructionValue:
					retStr = PKToolsBusinessLogic.Strings.PartInstruction;
					break;
				case BOMRuleCategories.RoutingCodeExclusion:
					retStr = PKToolsBusinessLogic.Strings.RoutingCode;
					break;
			}

			return retStr;
		}
	}

	/// <summary>
	/// Plain holder for one lookup-table search hit; nothing in this class fills or checks the
	/// fields.
	/// </summary>
	public class BOMLookupTableSearchResult
	{
		public int BomLookupTableID;
		public int AttributeGroupID;
		public string Name;
		public int MatchingRowCount;

		public BOMLookupTableSearchResult() { }
	}

	/// <summary>
	/// Plain holder for one rule-action search hit; the default constructor leaves every field at
	/// its default value.
	/// </summary>
	public class BOMRuleActionSearchResult
	{
		public int RuleID;
		public string Description;
		public int RuleListID;
		public string Value;

		public BOMRuleActionSearchResult() { }
	}

	/// <summary>
	/// Value type, so each assignment copies all three fields. ToString returns PresetName, which
	/// is null on a default instance.
	/// </summary>
	public struct PresetDiscount
	{
		public Guid PresetDiscountID;
		public string PresetName;
		public double DiscountPercent;

		public override string ToString()
		{
			return PresetName;
		}
	}

	/// <summary>
	/// Value type whose ToString returns dname, which is null until assigned.
	/// </summary>
	public struct Dimension
	{
		public string dname;
		public Guid DimensionID;

		public override string ToString()
		{
			return dname;
		}
	}

	/// <summary>
	/// Value type pairing an answer ID with its name; ToString returns dname, which is null until
	/// set.
	/// </summary>
	public struct DimensionAnswer
	{
		public Guid AnswerID;
		public string dname;

		public override string ToString()
		{
			return dname;
		}
	}
}
