/*
 * Describes the variables of a generated rule script and writes them out as Visual Basic source
 * text. ScriptVariable holds a name, a type, a default value and a Used flag, and its subclasses
 * build prefixed names for questions, answers, dimensions, custom functions, calculations and
 * multiple-unit condition functions. Every name goes through SafeName, so only ASCII letters,
 * digits and underscores reach the script. VariableContainerClass gathers these variables into
 * lists and renders a private class from them. It emits property declarations only for variables
 * marked Used, then initialization routines, then a constructor that calls those routines in the
 * order they were generated.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// Base description of one script variable. The VariableName setter sanitizes the name, and the
    /// two declaration methods turn the fields into a line of script text.
    /// </summary>
    internal class ScriptVariable
    {
        /// <summary>
        /// Written by the VariableName setter, so after any assignment it holds only sanitized
        /// characters; the parameterless constructor sets it to null directly.
        /// </summary>
        private string m_sVariableName;
        public string VariableType;
        public string DefaultValue;
        public bool Used;
        public string ContainerName;
        /// <summary>
        /// Right-hand expression that CreateBodyInitializeVariables assigns to this variable; when
        /// it is null, no assignment is generated.
        /// </summary>
        public string ValueFromContext;

        /// <summary>
        /// With these defaults, GetDeclaration gives "= Nothing" and GetPropertyDeclaration gives
        /// no initializer, because "Nothing" is one of the values it suppresses.
        /// </summary>
        public ScriptVariable()
        {
            m_sVariableName = null;
            this.VariableType = null;
            this.Used = false;
            this.DefaultValue = "Nothing";
            this.ContainerName = null;
        }

        /// <summary>
        /// Passes a null ValueFromContext, so a container will not generate an initialization
        /// statement for variables built this way.
        /// </summary>
        public ScriptVariable(string variableName, string variableType,
                              string defaultValue, string containerName)
            : this(variableName, variableType, defaultValue, containerName, null) { }

        /// <summary>
        /// Runs the parameterless constructor first, then overwrites every field it set except
        /// Used, which stays false.
        /// </summary>
        public ScriptVariable(string variableName, string variableType,
                              string defaultValue, string containerName, string valueFromContext)
            : this()
        {
            // Assigning through the property runs SafeName, so a null name throws here rather than
            // being stored.
            this.VariableName = variableName;
            this.VariableType = variableType;
            this.DefaultValue = defaultValue;
            this.ContainerName = containerName;
            this.ValueFromContext = valueFromContext;
        }
        public string VariableName
        {
            get { return m_sVariableName; }
            // Every subclass that builds a name with += reads the current value and writes it
            // back, so appended suffixes are sanitized as well.
            set { m_sVariableName = SafeName(value); }
        }

        /// <summary>
        /// Builds a local Dim statement. An initializer is added for any non-empty default,
        /// including "Nothing"; for example, Name "x", Type "Single", Default "-1" gives "Dim x As
        /// Single = -1".
        /// </summary>
        public string GetDeclaration()
        {
            // A null or empty default omits the "= value" part.
            if (DefaultValue != null && DefaultValue.Length > 0)
                return "Dim " + m_sVariableName + " As " + VariableType + " = " + DefaultValue;
            else
                return "Dim " + m_sVariableName + " As " + VariableType;
        }

        /// <summary>
        /// overloaded method to provide public property as default
        /// </summary>
        public string GetPropertyDeclaration()
        {
            return GetPropertyDeclaration(false);
        }

        /// <summary>
        /// overloaded method to provide an indicator of whether the property should be private
        /// </summary>
        public string GetPropertyDeclaration(bool isPrivate)
        {
            // The scope keyword includes its trailing space, so the rest of the line can be
            // appended directly.
            string scope = isPrivate ? "Private " : "Public ";
            // Leaves out an initializer when the default is "Nothing", "0" or "False". For
            // example, a Boolean defaulting to "False" gives "Public m_bRan_AU1 As Boolean", while
            // a default of "True" gives "Public CFNotSet_F As Boolean = True".
            if (DefaultValue != null && DefaultValue.Length > 0 && DefaultValue != "Nothing" && DefaultValue != "0" && DefaultValue != "False")
                return scope + m_sVariableName + " As " + VariableType + " = " + DefaultValue;
            else
                return scope + m_sVariableName + " As " + VariableType;
        }

        /// <summary>
        /// Qualifies the name with its container when one is set, so Name "Q1_X" with container
        /// "Ctx" gives "Ctx.Q1_X"; a null or empty container returns the bare name.
        /// </summary>
        public string FullVariableName
        {
            get
            {
                string sFullName = m_sVariableName;
                if (ContainerName != null && ContainerName.Length > 0)
                    sFullName = ContainerName + "." + m_sVariableName;
                return sFullName;

            }
        }
        /// <summary>
        /// Keeps only ASCII letters, digits and underscore, dropping everything else, including
        /// spaces and accented letters; for example, "Größe-2 a" becomes "Gre2a". A null argument
        /// throws on ToCharArray.
        /// </summary>
        public static string SafeName(string Name)
        {
            // Remove any invalid characters
            char[] aChars = Name.ToCharArray();
            // Sized for the worst case in which every character is kept; q counts the characters
            // actually copied.
            char[] aNew = new char[aChars.Length];
            int q = 0;
            foreach (char t in aChars)
            {
                if ((t >= 'a' && t <= 'z') ||
                    (t >= 'A' && t <= 'Z') ||
                    (t >= '0' && t <= '9') ||
                    t == '_')
                {
                    aNew[q++] = t;
                }
            }
            // Only the first q characters are used, so a name with no valid characters becomes an
            // empty string.
            return new String(aNew, 0, q);
        }
    }

    /// <summary>
    /// This helper class is used to declare and set local variables in the script
    /// that are inserted from a particular rule.  It has some additional functionality
    /// to help support Condition Functions that are used to contain AND/OR combinations
    /// of multiple units.
    /// </summary>
    internal class MultipleUnitsConditionFunction : ScriptVariable
    {
        /// <summary>
        /// Boolean flag variable named "m_bRan_" plus PrivateFunctionName, defaulting to False,
        /// which gives the generated function somewhere to record that it has already run.
        /// </summary>
        public ScriptVariable RanVariable { get; private set; }
        public ScriptVariable ResultVariable { get; private set; }

        /// <summary>
        /// Unit-type abbreviation followed by the counter, such as "AUS3"; it is also the stem of
        /// the Ran and Result variable names.
        /// </summary>
        public string PrivateFunctionName { get; private set; }

        /// <summary>
        /// Compared with SameCondition in FindMultipleUnitsConditionFunctions to detect an existing
        /// function for the same rule.
        /// </summary>
        public SimpleRule SourceRule { get; private set; }

        /// <summary>
        /// When set, FindMultipleUnitsConditionFunctions treats this variable's name as part of the
        /// match key; the question and dimension sources below work the same way.
        /// </summary>
        public ScriptVariable SourceScriptVariable { get; set; }
        public QuestionVariable<Guid> SourceQuestionVariable { get; set; }
        public DimensionVariable SourceDimensionVariable { get; set; }

        /// <summary>
        /// Part of the lookup key in FindMultipleUnitsConditionFunctions, alongside the rule and
        /// source variable names.
        /// </summary>
        public ConditionTypes SourceConditionType { get; set; }

        /// <summary>
        /// Builds a Boolean variable named from the unit target, counter, comparison and operands.
        /// For example, target AllUnitsSubUnits, counter 3, standard "Q1_Color", Greater and answer
        /// "A2_Red" give "AUS3_Q1_Color_GT_A2_Red". The base parameterless constructor runs
        /// implicitly, so the default value stays "Nothing".
        /// </summary>
        public MultipleUnitsConditionFunction(SimpleRule sourceRule, ConditionTypes sourceConditionType, int counter,
                                              string standardVariableName, string answerVariableName, string containerName)
        {
            SourceRule = sourceRule;

            // First determine a function name based on the unit type
            string sName = "UnknownTarget";
            // Each short enum value and its long alias map to the same abbreviation, so both
            // spellings produce identical function names.
            switch (sourceRule.ConditionTarget)
            {
                case ConditionTargetType.US:
                case ConditionTargetType.UnitAndSubunits:
                    sName = "US";
                    break;
                case ConditionTargetType.AUS:
                case ConditionTargetType.AllUnitsSubUnits:
                    sName = "AUS";
                    break;
                case ConditionTargetType.AU:
                case ConditionTargetType.AllUnits:
                    sName = "AU";
                    break;
                // Any other target stops script generation with an exception that names the rule
                // ID.
                default:
                    throw new ApplicationException("The condition target type of " + sourceRule.ConditionTarget.ToString() + " is not supported within a condition function for mutiple units.  Rule: " + sourceRule.ID.ToString());
            }

            // The counter keeps names unique when one rule produces several functions of the same
            // target type, for example "AU1" and "AU2".
            PrivateFunctionName = sName + counter.ToString();

            // An empty container name keeps these flags unqualified in FullVariableName.
            RanVariable = new ScriptVariable("m_bRan_" + PrivateFunctionName, "Boolean", "False", String.Empty);
            ResultVariable = new ScriptVariable("m_bResult_" + PrivateFunctionName, "Boolean", "False", String.Empty);

            // The standard name and the answer name are optional. With neither present, the
            // example above becomes just "AUS3_GT".
            string sComparisonName = string.Empty;
            if (!string.IsNullOrEmpty(standardVariableName))
                sComparisonName = standardVariableName + "_";

            this.SourceConditionType = sourceConditionType;

            // Maps each comparison to a short code. Unsupported condition types throw, so no
            // function is created for them.
            switch (SourceConditionType)
            {
                case ConditionTypes.Equal:
                    sComparisonName += "EQ";
                    break;
                case ConditionTypes.NotEqual:
                    sComparisonName += "NEQ";
                    break;
                case ConditionTypes.Greater:
                    sComparisonName += "GT";
                    break;
                case ConditionTypes.GreaterEqual:
                    sComparisonName += "GTEQ";
                    break;
                case ConditionTypes.Less:
                    sComparisonName += "LT";
                    break;
                case ConditionTypes.LessEqual:
                    sComparisonName += "LTEQ";
                    break;
                case ConditionTypes.Like:
                    sComparisonName += "LK";
                    break;
                case ConditionTypes.NotLike:
                    sComparisonName += "NLK";
                    break;
                default:
                    {
                        throw new ApplicationException("The script could not be generated because an unsupported condition type was used (" + SourceConditionType.ToString() + "). Rule ID = " + sourceRule.ID.ToString());
                    }
            }
            // Leading underscore is added only when there is an answer, so no trailing underscore
            // appears otherwise.
            if (!String.IsNullOrEmpty(answerVariableName))
            {
                sComparisonName += "_" + answerVariableName;
            }

            // Goes through SafeName, so characters such as hyphens in the operand names are
            // dropped from the final name.
            this.VariableName = PrivateFunctionName + "_" + sComparisonName;
            this.VariableType = "Boolean";
            this.ContainerName = containerName;
            // Marked Used at creation, so the owning container always counts this function as
            // used.
            this.Used = true;
        }
    }

    /// <summary>
    /// Result slot for a custom function. It is paired with a Boolean NotSet flag that starts True;
    /// CreateProperties declares both together whenever the result is used.
    /// </summary>
    internal class CustomFunctionResultVariable : ScriptVariable
    {
        public ScriptVariable NotSetVariable;
        public string FunctionName;

        /// <summary>
        /// Passes a null default, so the result property is declared with no initializer. The
        /// lookup key FunctionName keeps the raw, unsanitized name.
        /// </summary>
        public CustomFunctionResultVariable(string FunctionName, string ReturnType, string ContainerName)
            : base("CF_" + FunctionName, ReturnType, null, ContainerName)
        {
            this.FunctionName = FunctionName;
            // For function "Total" this gives "CFNotSet_Total", declared as "= True" because True
            // is not one of the suppressed defaults.
            this.NotSetVariable = new ScriptVariable("CFNotSet_" + FunctionName, "Boolean", "True", ContainerName);
        }
    }

    /// <summary>
    /// Like CustomFunctionResultVariable, but the counter goes into both names, so the same
    /// calculation name can appear more than once.
    /// </summary>
    internal class CustomCalculationResultVariable : ScriptVariable
    {
        public ScriptVariable NotSetVariable;
        public string CalculationName;

        /// <summary>
        /// Calculation "Sum" with counter 4 gives "CC4_Sum" and "CCNotSet4_Sum".
        /// </summary>
        public CustomCalculationResultVariable(string CalculationName, string ReturnType, string ContainerName, int Counter)
            : base("CC" + Counter.ToString() + "_" + CalculationName, ReturnType, null, ContainerName)
        {
            this.CalculationName = CalculationName;
            this.NotSetVariable = new ScriptVariable("CCNotSet" + Counter.ToString() + "_" + CalculationName, "Boolean", "True", ContainerName);
        }
    }

    /// <summary>
    /// A question group variable that owns the QuestionVariables read from it. Its Used value also
    /// counts use by any of those questions.
    /// </summary>
    internal class QuestionListVariable : ScriptVariable
    {
        public Guid GroupID;
        public string GroupBackendName;
        public List<QuestionVariable<Guid>> Questions;
        public string QuestionsPropertyName;

        /// <summary>
        /// Group "Main" with counter 2 gives variable "Group2_Main" of type "QuestionGroup";
        /// QuestionsPropertyName is the member name used in generated lookups.
        /// </summary>
        public QuestionListVariable(Guid GroupID, string GroupName, int Counter) : base()
        {
            this.GroupID = GroupID;
            this.GroupBackendName = GroupName;
            this.VariableName = "Group" + Counter.ToString() + "_" + GroupName;
            this.Questions = new List<QuestionVariable<Guid>>();
            this.VariableType = "QuestionGroup";
            this.QuestionsPropertyName = "Questions";
        }

        /// <summary>
        /// Uses the name for both the variable and the backend name, sets an empty group ID and
        /// applies the caller's type instead of "QuestionGroup".
        /// </summary>
        public QuestionListVariable(string Name, string Type)
        {
            this.VariableName = Name;
            this.VariableType = Type;
            this.GroupID = Guid.Empty;
            this.GroupBackendName = Name;
            this.Questions = new List<QuestionVariable<Guid>>();
            this.QuestionsPropertyName = "Questions";
        }

        /// <summary>
        /// Hides the base member instead of overriding it, so only code that holds a
        /// QuestionListVariable reference sees the question check; through a ScriptVariable
        /// reference, only the stored flag is read.
        /// </summary>
        public new bool Used
        {
            get 
            { 
                if (base.Used) 
                    return true; 
                else
                {
                    // A list counts as used when any question in it, or that question's value
                    // variable, is used.
                    foreach (QuestionVariable<Guid> qv in Questions)
                    {
                        if (qv.Used || (qv.ValueVariable != null && qv.ValueVariable.Used))
                            return true;
                    }
                }
                return false;
            }
            // The setter stores the value it is given in the base flag.
            set { base.Used = value; }
        }
    }

    /// <summary>
    /// Variable for one question in a group. Its name is built from the counter, the group and the
    /// question kind, and it owns a QuestionValueVariable for the question's current value.
    /// </summary>
    internal class QuestionVariable<IDType> : ScriptVariable
    {
        private QuestionConditionTypes m_eCondType;

        public IDType QuestionID;
        public string QuestionBackendName;
        public QuestionValueVariable ValueVariable;

        /// <summary>
        /// The QuestionName, without the counter, group or suffix, is kept as QuestionBackendName
        /// and used for the item lookup in generated code.
        /// </summary>
        public QuestionVariable(IDType QuestionID, string QuestionName, int Counter, QuestionConditionTypes QType, string GroupName, string VariableType)
        {
            this.m_eCondType = QType;
            // Counter 5, group "Grp" and question "Color" as FreeText give "Q5_Grp_ColorFreeText";
            // a null or empty group omits the "Grp_" part.
            string sBase = "Q" + Counter.ToString() + "_";
            if (GroupName != null && GroupName.Length > 0)
                sBase += GroupName + "_";

            this.VariableName = sBase + QuestionName;
            // MultipleChoice and any unlisted kind add no suffix.
            switch (QType)
            {
                case QuestionConditionTypes.FreeText:
                    VariableName += "FreeText";
                    break;
                case QuestionConditionTypes.FreeNumeric:
                    VariableName += "FreeNumeric";
                    break;
                case QuestionConditionTypes.MultipleChoice:
                    //do nothing
                    break;
            }
            this.QuestionID = QuestionID;
            this.QuestionBackendName = QuestionName;
            this.VariableType = VariableType;
            // The value variable always uses the Question property style, so it reads properties
            // such as CurrentStringValue rather than StringValue.
            this.ValueVariable = new QuestionValueVariable(QuestionName, Counter, QType, GroupName, QuestionValueVariablePropertyType.Question);
        }

        public QuestionConditionTypes QuestionConditionType
        {
            get
            {
                return this.m_eCondType;
            }
        }
    }

    /// <summary>
    /// Named reference to one answer, typed "Answer". Counter 1, group "G", question "Q" and answer
    /// "Yes" give "A1_G_Q_Yes", and an empty group or question leaves out its part.
    /// </summary>
    internal class AnswerVariable : ScriptVariable
    {
        public string AnswerName;

        /// <summary>
        /// Group and question parts are added only when they are non-empty, so no double
        /// underscores appear.
        /// </summary>
        public AnswerVariable(string AnswerName, string QuestionName, int Counter, string GroupName)
            : base()
        {
            string sBase = "A" + Counter.ToString() + "_";
            if (GroupName != null && GroupName.Length > 0)
                sBase = sBase + GroupName + "_";
            if (QuestionName != null && QuestionName.Length > 0)
                sBase = sBase + QuestionName + "_";
            VariableName = sBase + AnswerName;
            VariableType = "Answer";
            this.AnswerName = AnswerName;
        }
    }

    /// <summary>
    /// Holds a question's current value in the generated script. ValueProperty is the member suffix
    /// read from the question or answer object, and CreateSetQuestionValueStatements emits that
    /// assignment.
    /// </summary>
    internal class QuestionValueVariable : ScriptVariable
    {
        public string ValueProperty;
        public QuestionConditionTypes QuestionConditionType;

        /// <summary>
        /// Question "Color" with counter 5 and group "Grp" gives "QV5_Grp_ColorAnswer" for
        /// MultipleChoice, "...StringValue" for FreeText and "...FloatValue" for FreeNumeric.
        /// </summary>
        public QuestionValueVariable(string QuestionName, int Counter, QuestionConditionTypes QType, string GroupName, QuestionValueVariablePropertyType QuestionValueVariablePropertyType)
        {
            this.QuestionConditionType = QType;
            string sBase = "QV" + Counter.ToString() + "_";
            if (GroupName != null && GroupName.Length > 0)
                sBase += GroupName + "_";

            // An unlisted question kind gets no suffix here, but the default branch below still
            // treats it as String.
            this.VariableName = sBase + QuestionName;
            switch (QType)
            {
                case QuestionConditionTypes.MultipleChoice:
                    VariableName += "Answer";
                    break;
                case QuestionConditionTypes.FreeText:
                    VariableName += "StringValue";
                    break;
                case QuestionConditionTypes.FreeNumeric:
                    VariableName += "FloatValue";
                    break;
            }
            // Starts unused, so no property or assignment is emitted until a caller marks it.
            this.Used = false;
            switch (QType)
            {
                case QuestionConditionTypes.FreeText:
                    VariableType = "String";
                    switch (QuestionValueVariablePropertyType)
                    {
                        case QuestionValueVariablePropertyType.Question:
                            ValueProperty = ".CurrentStringValue";
                            break;
                        case QuestionValueVariablePropertyType.Answer:
                            ValueProperty = ".StringValue";
                            break;
                    }
                    break;
                case QuestionConditionTypes.FreeNumeric:
                    VariableType = "Single";
                    // Numeric values default to -1. Because "-1" is not a suppressed default, the
                    // property line includes "= -1".
                    DefaultValue = "-1";
                    switch (QuestionValueVariablePropertyType)
                    {
                        case QuestionValueVariablePropertyType.Question:
                            ValueProperty = ".CurrentFloatValue";
                            break;
                        case QuestionValueVariablePropertyType.Answer:
                            ValueProperty = ".FloatValue";
                            break;
                    }
                    break;
                // MultipleChoice and any other kind read the answer's backend name as a String. A
                // property type outside Question and Answer leaves ValueProperty null.
                default:
                    VariableType = "String";
                    switch (QuestionValueVariablePropertyType)
                    {
                        case QuestionValueVariablePropertyType.Question:
                            ValueProperty = ".CurrentAnswerBackendName";
                            break;
                        case QuestionValueVariablePropertyType.Answer:
                            ValueProperty = ".BackendName";
                            break;
                    }
                    break;
            }
        }

    }

    /// <summary>
    /// Variable for one dimension, typed "Dimension". It owns a DimensionValueVariable that
    /// CreateRoutineInitializeDimensions fills from it.
    /// </summary>
    internal class DimensionVariable : ScriptVariable
    {
        private Guid oDimensionID = Guid.Empty;
        private string sDimensionBackendName = string.Empty;
        private DimensionValueVariable oValueVariable;

        private QuestionConditionTypes m_eCondType;

        /// <summary>
        /// Dimension "Size" with counter 2 gives "D2_Size" for MultipleChoice and "D2_SizeFree" for
        /// any other kind.
        /// </summary>
        public DimensionVariable(Guid DimensionID, string DimensionName, int Counter, QuestionConditionTypes DType)
        {
            this.m_eCondType = DType;
            string sBase = "D" + Counter.ToString() + "_";
            this.VariableName = sBase + DimensionName;
            if (DType != QuestionConditionTypes.MultipleChoice)
                VariableName += "Free";
            this.DimensionID = DimensionID;
            this.DimensionBackendName = DimensionName;
            this.VariableType = "Dimension";
            // The value variable is built eagerly, so it can throw here for a kind it does not
            // recognize.
            ValueVariable = new DimensionValueVariable(DimensionName, Counter, DType);
        }

        public QuestionConditionTypes QuestionConditionType
        {
            get
            {
                return this.m_eCondType;
            }
        }

        public Guid DimensionID
        {
            get { return this.oDimensionID; }
            set
            {
                if (this.oDimensionID != value)
                {
                    this.oDimensionID = value;
                }
            }
        }

        public string DimensionBackendName
        {
            get { return this.sDimensionBackendName; }
            set
            {
                if (this.sDimensionBackendName != value)
                {
                    this.sDimensionBackendName = value;
                }
            }
        }

        public DimensionValueVariable ValueVariable
        {
            get { return this.oValueVariable; }
            set
            {
                if (this.oValueVariable != value)
                {
                    this.oValueVariable = value;
                }
            }
        }
    }

    /// <summary>
    /// Value holder for a dimension. ValueProperty is appended to the dimension variable name in
    /// the generated assignment.
    /// </summary>
    internal class DimensionValueVariable : ScriptVariable
    {
        private string sValueProperty = string.Empty;

        /// <summary>
        /// Dimension "Size" with counter 2 gives "DV2_SizeAnswer" for MultipleChoice and
        /// "DV2_SizeValue" for any other kind.
        /// </summary>
        public DimensionValueVariable(string DimensionName, int Counter, QuestionConditionTypes DType)
        {
            string sBase = "DV" + Counter.ToString() + "_";
            this.VariableName = sBase + DimensionName;
            if (DType == QuestionConditionTypes.MultipleChoice)
                VariableName += "Answer";
            else
                VariableName += "Value";
            this.Used = false;
            // The enum's zero value and FreeNumeric are handled as numeric. MultipleChoice is
            // handled as a string answer, and any other value throws.
            switch (DType)
            {
                // Must differ from every other case label in this switch for the code to compile,
                // so this label covers the zero-valued member alone.
                case default(QuestionConditionTypes):
                case QuestionConditionTypes.FreeNumeric:
                    this.VariableType = "Single";
                    this.DefaultValue = "-1";
                    this.ValueProperty = ".Value";
                    break;
                case QuestionConditionTypes.MultipleChoice:
                    this.VariableType = "String";
                    this.ValueProperty = ".CurrentAnswerBackendName";
                    break;
                // The exception propagates out of the DimensionVariable constructor, so no
                // dimension variable exists for an unrecognized kind.
                default:
                    throw new NotImplementedException("Dimension type " + DType.ToString() + " is not recognized by the rule script generator");
            }
        }

        public string ValueProperty
        {
            get { return this.sValueProperty; }
            set
            {
                if (this.sValueProperty != value)
                {
                    this.sValueProperty = value;
                }
            }
        }
    }

    /// <summary>
    /// Renders one private script class from its variable lists. ToScript emits, in order, the
    /// properties, the initialization routines, a constructor that calls them, and any additional
    /// routines that subclasses supply.
    /// </summary>
    internal class VariableContainerClass
    {
        /// <summary>
        /// One indent level is four spaces. IncreaseIndent and DecreaseIndent add or remove exactly
        /// this string.
        /// </summary>
        protected const string INDENT_ONCE = "    ";

        public List<ScriptVariable> Variables { get; private set; }
        public List<QuestionListVariable> QuestionLists { get; private set; }
        public List<CustomFunctionResultVariable> CustomFunctionResults { get; private set; }
        public List<MultipleUnitsConditionFunction> MultipleUnitsConditionFunctions { get; private set; }
        public List<CustomCalculationResultVariable> CustomCalculationResults { get; private set; }
        public List<DimensionVariable> Dimensions { get; private set; }
        /// <summary>
        /// Passed to the generated constructor and stored on Me. Its name is also used in the "Is
        /// Nothing" guard of every initialization routine.
        /// </summary>
        public ScriptVariable ContextVariable { get; private set; }
        public string ObjectName { get; private set; }
        /// <summary>
        /// Explicit used flag. The Used getter also returns true when any contained variable is
        /// used, so this flag alone does not make a class unused.
        /// </summary>
        private bool m_Used;
        public string ClassName { get; private set; }
        /// <summary>
        /// Shared, mutable indentation for every emit method. Each method that calls IncreaseIndent
        /// must call DecreaseIndent before it returns, so the levels stay balanced.
        /// </summary>
        protected string m_sIndent = INDENT_ONCE;

        /// <summary>
        /// The class name is sanitized, but the object name is stored as given. All lists start
        /// empty, so Used starts false.
        /// </summary>
        public VariableContainerClass(string className, string objectName, ScriptVariable contextVariable)
        {
            // A class name with no valid characters becomes empty, which produces "Private Class "
            // with no name.
            this.ClassName = ScriptVariable.SafeName(className);
            this.ObjectName = objectName;
            this.ContextVariable = contextVariable;
            Variables = new List<ScriptVariable>();
            QuestionLists = new List<QuestionListVariable>();
            Dimensions = new List<DimensionVariable>();
            CustomFunctionResults = new List<CustomFunctionResultVariable>();
            MultipleUnitsConditionFunctions = new List<MultipleUnitsConditionFunction>();
            CustomCalculationResults = new List<CustomCalculationResultVariable>();
            m_Used = false;
        }

        /// <summary>
        /// Returns true as soon as the explicit flag or any contained variable is used. For
        /// dimensions only the dimension itself is checked here, not its value variable.
        /// </summary>
        public virtual bool Used
        {
            get 
            {
                if (m_Used)
                    return true;
                else
                {
                    foreach (ScriptVariable sv in Variables)
                    {
                        if (sv.Used)
                            return true;
                    }
                    // A list's own Used already covers its questions; the inner loop repeats that
                    // check on each question.
                    foreach (QuestionListVariable qlv in QuestionLists)
                    {
                        if (qlv.Used)
                            return true;
                        foreach (QuestionVariable<Guid> qv in qlv.Questions)
                        {
                            if (qv.Used || (qv.ValueVariable != null && qv.ValueVariable.Used))
                                return true;
                        }
                    }
                    foreach (DimensionVariable dv in Dimensions)
                    {
                        if (dv.Used)
                            return true;
                    }
                    foreach (CustomFunctionResultVariable cf in CustomFunctionResults)
                    {
                        if (cf.Used)
                        {
                            return true;
                        }
                    }
                    foreach (MultipleUnitsConditionFunction muf in MultipleUnitsConditionFunctions)
                    {
                        if (muf.Used)
                        {
                            return true;
                        }
                    }
                    foreach (CustomCalculationResultVariable cc in CustomCalculationResults)
                    {
                        if (cc.Used)
                        {
                            return true;
                        }
                    }
                    return false;
                }
            }
            set { m_Used = value; }
        }

        /// <summary>
        /// Sanitizes the lookup name the same way stored names are sanitized, so "my-var" finds a
        /// variable stored as "myvar". It returns the first match, or null.
        /// </summary>
        public ScriptVariable FindVariable(string Name)
        {
            string sName = ScriptVariable.SafeName(Name);
            foreach (ScriptVariable sv in Variables)
            {
                if (sv.VariableName == sName)
                    return sv;
            }
            return null;
        }

        /// <summary>
        /// Compares the raw FunctionName, so the caller must pass the unsanitized name used when
        /// the result was created. It returns null when there is no match.
        /// </summary>
        public CustomFunctionResultVariable FindCustomResultVariable(string Name)
        {
            foreach (CustomFunctionResultVariable sv in CustomFunctionResults)
            {
                if (sv.FunctionName == Name)
                    return sv;
            }
            return null;
        }

        /// <summary>
        /// Returns the first function whose rule has the same condition and whose condition type is
        /// equal, with every non-null source variable named functionName. A function with no source
        /// variables matches on rule and type alone.
        /// </summary>
        public MultipleUnitsConditionFunction FindMultipleUnitsConditionFunctions(SimpleRule simpleRule, ConditionTypes conditionType, string functionName)
        {
            // Don't use == below, and instead use the method SameCondition, because the method has some smarts around Equal vs Less and Greater with
            //  regards to dates and doubles.  This code is currently being used for number units.
            foreach (MultipleUnitsConditionFunction sv in MultipleUnitsConditionFunctions)
            {
                // The false argument is passed straight to SameCondition, which decides how the
                // two rules compare.
                if (sv.SourceRule != null && sv.SourceRule.SameCondition(simpleRule, false) && sv.SourceConditionType == conditionType)
                {
                    if (sv.SourceScriptVariable == null || sv.SourceScriptVariable.VariableName == functionName)
                    {
                        if (sv.SourceQuestionVariable == null || sv.SourceQuestionVariable.VariableName == functionName)
                        {
                            if (sv.SourceDimensionVariable == null || sv.SourceDimensionVariable.VariableName == functionName)
                            {
                                return sv;
                            }
                        }
                    }
                }
            }
            return null;
        }

        public CustomCalculationResultVariable FindCustomCalculationResultVariable(string Name)
        {
            foreach (CustomCalculationResultVariable sv in CustomCalculationResults)
            {
                if (sv.CalculationName == Name)
                    return sv;
            }
            return null;
        }

        /// <summary>
        /// Adds exactly one level; each call needs a matching DecreaseIndent.
        /// </summary>
        protected void IncreaseIndent()
        {
            m_sIndent += INDENT_ONCE;
        }

        /// <summary>
        /// Removes one level from the end of the indent.
        /// </summary>
        protected void DecreaseIndent()
        {
            int iLen = m_sIndent.Length - INDENT_ONCE.Length;
            // At zero length the indent stays empty, so extra calls cannot throw.
            if (iLen >= 0)
                m_sIndent = m_sIndent.Remove(iLen);
        }

        /// <summary>
        /// Restarts the indent at one level, so repeated calls produce identical text. The class
        /// line sits at one level, members at two and routine bodies at three.
        /// </summary>
        public virtual ScriptComponent ToScript()
        {
            StringBuilder sbRet = new StringBuilder();
            // Without this reset, indentation left over from a previous call would shift the whole
            // class.
            m_sIndent = INDENT_ONCE;

            // declare class
            sbRet.AppendLine(m_sIndent + "Private Class " + ClassName);
            IncreaseIndent();

            CreateProperties(sbRet);

            // Hack to get PK-3.9 jitIn caching to work, has to initialize constructor before the module referencing it.
            List<string> initializationMethodNames = new List<string>();
            // Each generated routine adds its name to the list, and CreateConstructor then emits
            // one call per name in the same order.
            CreateRoutinesForInitialization(sbRet, initializationMethodNames);
            CreateConstructor(sbRet, initializationMethodNames);

            CreateAdditionalRoutines(sbRet);

            DecreaseIndent();
            sbRet.AppendLine(m_sIndent + "End Class");

            // Save
            ScriptComponent sComp = new ScriptComponent(ScriptComponentTypes.Class, sbRet.ToString());

            // Return
            return sComp;
        }

        /// <summary>
        /// Declares the context variable first, then each group of used variables, all as Public
        /// properties with their suppressed-default rules.
        /// </summary>
        protected virtual void CreateProperties(StringBuilder script)
        {
            // Written unconditionally, so ContextVariable must not be null when ToScript runs.
            script.AppendLine(m_sIndent + this.ContextVariable.GetPropertyDeclaration());
            foreach (ScriptVariable sv in Variables)
            {
                if (sv.Used)
                {
                    script.AppendLine(m_sIndent + sv.GetPropertyDeclaration());
                }
            }
            foreach (CustomFunctionResultVariable sv in CustomFunctionResults)
            {
                if (sv.Used)
                {
                    script.AppendLine(m_sIndent + sv.NotSetVariable.GetPropertyDeclaration());
                    script.AppendLine(m_sIndent + sv.GetPropertyDeclaration());
                }
            }
            foreach (CustomCalculationResultVariable cc in CustomCalculationResults)
            {
                if (cc.Used)
                {
                    script.AppendLine(m_sIndent + cc.NotSetVariable.GetPropertyDeclaration());
                    script.AppendLine(m_sIndent + cc.GetPropertyDeclaration());
                }
            }
            foreach (QuestionListVariable qlv in QuestionLists)
            {
                if (qlv.Used)
                {
                    // A question list that is the context object itself is already declared on the
                    // line above.
                    if (qlv.VariableName != this.ContextVariable.VariableName)     // don't print twice
                        script.AppendLine(m_sIndent + qlv.GetPropertyDeclaration());
                    foreach (QuestionVariable<Guid> qv in qlv.Questions)
                    {
                        // A question gets a property if either it or its value variable is used,
                        // because the value is read through the question.
                        if (qv.Used || qv.ValueVariable.Used)
                        {
                            script.AppendLine(m_sIndent + qv.GetPropertyDeclaration());
                            if (qv.ValueVariable.Used)
                            {
                                script.AppendLine(m_sIndent + qv.ValueVariable.GetPropertyDeclaration());
                            }
                        }
                    }
                }
            }
            foreach (DimensionVariable dv in Dimensions)
            {
                // The dimension property is declared whenever its value variable is used, since
                // the value is read through the dimension.
                if (dv.Used || dv.ValueVariable.Used)
                {
                    script.AppendLine(m_sIndent + dv.GetPropertyDeclaration());
                    if (dv.ValueVariable.Used)
                    {
                        script.AppendLine(m_sIndent + dv.ValueVariable.GetPropertyDeclaration());
                    }
                }
            }
        }

        /// <summary>
        /// Emits a constructor that stores the context argument in the class property of the same
        /// name, then calls each initialization routine in list order.
        /// </summary>
        private void CreateConstructor(StringBuilder script, List<string> initializationMethodNames)
        {
            script.AppendLine();

            // The trailing " _" is the Visual Basic line continuation, which attaches the
            // attribute to the Sub on the next line.
            script.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");

            script.AppendLine(m_sIndent + "Public Sub New(ByVal " + this.ContextVariable.VariableName + " as " + ContextVariable.VariableType + ")");
            IncreaseIndent();

            // Me. tells the property apart from the parameter with the same name.
            script.AppendLine(m_sIndent + "Me." + this.ContextVariable.VariableName + " = " + this.ContextVariable.VariableName);

            foreach (string methodName in initializationMethodNames)
            {
                script.AppendLine(m_sIndent + methodName + "()");
            }
            
            DecreaseIndent();
            script.AppendLine(m_sIndent + "End Sub");
        }

        /// <summary>
        /// Virtual so subclasses can add or reorder routines. The order here sets the order of the
        /// constructor's calls: other fields, then each question list, then dimensions.
        /// </summary>
        protected virtual void CreateRoutinesForInitialization(StringBuilder script, List<string> initializationMethodNames)
        {
            CreateRoutineInitializeVariables(script, initializationMethodNames);
            CreateRoutineInitializeQuestions(script, initializationMethodNames);
            CreateRoutineInitializeDimensions(script, initializationMethodNames);
        }

        /// <summary>
        /// Emits InitOtherFields only when some plain variable is used. The routine exits early
        /// when the context is Nothing.
        /// </summary>
        private void CreateRoutineInitializeVariables(StringBuilder script, List<string> initializationMethodNames)
        {
            // When this returns false, no routine is written and no name is added, so the
            // constructor makes no call for it.
            if (NeedsInitializeVariablesRoutine() == false)
                return;

            string sRoutineName = "InitOtherFields";
            initializationMethodNames.Add(sRoutineName);

            script.AppendLine();

            script.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");

            script.AppendLine(m_sIndent + "Private Sub " + sRoutineName + "()");
            IncreaseIndent();

            // Every later statement reads through the context, so this guard leaves every field at
            // its declared default when there is no context.
            script.AppendLine(m_sIndent + "If " + this.ContextVariable.VariableName + " Is Nothing Then Exit Sub");

            this.CreateBodyInitializeVariables(script);

            DecreaseIndent();
            script.AppendLine(m_sIndent + "End Sub");
        }

        /// <summary>
        /// Triggers on any used variable, even one without ValueFromContext, so the routine may
        /// contain only the guard.
        /// </summary>
        protected virtual bool NeedsInitializeVariablesRoutine()
        {
            return Variables.Exists(x => x.Used);
        }

        /// <summary>
        /// Assigns ValueFromContext only to used variables that have one. Variables without one
        /// keep their declared initializer.
        /// </summary>
        protected virtual void CreateBodyInitializeVariables(StringBuilder script)
        {
            foreach (ScriptVariable sv in Variables)
            {
                if (sv.Used && sv.ValueFromContext != null)
                    script.AppendLine(m_sIndent + sv.VariableName + " = " + sv.ValueFromContext);
            }
        }

        /// <summary>
        /// Emits one routine per used question list, numbered InitQuestions1, InitQuestions2 and so
        /// on. Only used lists advance the number, so the numbers have no gaps.
        /// </summary>
        private void CreateRoutineInitializeQuestions(StringBuilder script, List<string> initializationMethodNames)
        {
            int iRoutineNumber = 0;
            foreach (QuestionListVariable qlv in QuestionLists)
            {
                if (qlv.Used)
                {
                    // Pre-increment makes the first routine "InitQuestions1".
                    string sRoutineName = "InitQuestions" + (++iRoutineNumber).ToString();
                    initializationMethodNames.Add(sRoutineName);

                    script.AppendLine();

                    script.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");

                    script.AppendLine(m_sIndent + "Private Sub " + sRoutineName + "()");
                    IncreaseIndent();

                    script.AppendLine(m_sIndent + "If " + this.ContextVariable.VariableName + " Is Nothing Then Exit Sub");

                    this.CreateBodyInitializeQuestions(script, qlv);

                    DecreaseIndent();
                    script.AppendLine(m_sIndent + "End Sub");
                }
            }
        }

        /// <summary>
        /// Virtual hook for the routine body; in this class it emits nothing beyond the guard.
        /// Subclasses can build the body with CreateSetQuestionStatements and
        /// CreateSetQuestionValueStatements.
        /// </summary>
        protected virtual void CreateBodyInitializeQuestions(StringBuilder script, QuestionListVariable qlv)
        {

        }

        /// <summary>
        /// For each question that it or its value uses, emits a lookup such as Q1_Color =
        /// Group1_Main.Questions.Item(...), with the backend name passed through StringInQuotes.
        /// </summary>
        protected void CreateSetQuestionStatements(StringBuilder script, QuestionListVariable qlv)
        {
            foreach (QuestionVariable<Guid> qv in qlv.Questions)
            {
                if (qv.Used || qv.ValueVariable.Used)
                {
                    // Append, not AppendLine, because the item lookup finishes this statement on
                    // the next line.
                    script.Append(m_sIndent + qv.VariableName + " = " + qlv.VariableName);
                    script.AppendLine("." + qlv.QuestionsPropertyName + ".Item(" + SimpleRuleScriptGenerator.StringInQuotes(qv.QuestionBackendName) + ")");
                }
            }
        }

        /// <summary>
        /// Copies each used value out of its question, wrapped in an "If Not ... Is Nothing" test
        /// because the question lookup can yield Nothing.
        /// </summary>
        protected void CreateSetQuestionValueStatements(StringBuilder script, QuestionListVariable qlv)
        {
            foreach (QuestionVariable<Guid> qv in qlv.Questions)
            {
                QuestionValueVariable qvv = qv.ValueVariable;
                if (qvv.Used)
                {
                    // Must run after CreateSetQuestionStatements has assigned the question
                    // variable, or the test sees the declared default.
                    script.AppendLine(m_sIndent + "If Not " + qv.VariableName + " Is Nothing Then");
                    script.Append(m_sIndent + VariableContainerClass.INDENT_ONCE + qvv.VariableName);
                    script.AppendLine(" = " + qv.VariableName + qvv.ValueProperty);
                    script.AppendLine(m_sIndent + "End If");
                }
            }
        }

        /// <summary>
        /// Emits one InitDimensions routine for all dimensions that are used or whose value is
        /// used. With none, it writes nothing and adds no constructor call.
        /// </summary>
        private void CreateRoutineInitializeDimensions(StringBuilder script, List<string> initializationMethodNames)
        {
            // The same rule CreateProperties uses, so every dimension assigned here also has a
            // declared property.
            List<DimensionVariable> lstUsed = Dimensions.FindAll(dv => dv.Used || dv.ValueVariable.Used);
            if (lstUsed.Count == 0)
                return;

            string sRoutineName = "InitDimensions";
            initializationMethodNames.Add(sRoutineName);

            script.AppendLine();

            script.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");

            script.AppendLine(m_sIndent + "Private Sub " + sRoutineName + "()");
            IncreaseIndent();

            script.AppendLine(m_sIndent + "If " + this.ContextVariable.VariableName + " Is Nothing Then Exit Sub");

            // Initialize each dimension property and, if used, its Value variable
            // This code needs to use the ContextVariable to look for items by Backend Name in the .Dimensions collection
            foreach (DimensionVariable dv in lstUsed)
            {
                // Defaults to false, so the indexer form is used unless a subclass sets this
                // property.
                if (this.UseFindDimensionWithOutputParameter)
                {
                    script.AppendLine(m_sIndent + this.ContextVariable.VariableName + ".FindDimension(" + SimpleRuleScriptGenerator.StringInQuotes(dv.DimensionBackendName) + ", " + dv.VariableName + ")");
                }
                else
                {
                    script.AppendLine(m_sIndent + dv.VariableName + " = " + this.ContextVariable.VariableName + ".Dimensions(" + SimpleRuleScriptGenerator.StringInQuotes(dv.DimensionBackendName) + ")");
                }
                DimensionValueVariable dvv = dv.ValueVariable;
                if (dvv.Used)
                {
                    script.AppendLine(m_sIndent + "If Not " + dv.VariableName + " Is Nothing Then");
                    script.Append(m_sIndent + VariableContainerClass.INDENT_ONCE + dvv.VariableName);
                    script.AppendLine(" = " + dv.VariableName + dvv.ValueProperty);
                    script.AppendLine(m_sIndent + "End If");
                }
            }

            DecreaseIndent();
            script.AppendLine(m_sIndent + "End Sub");
        }

        /// <summary>
        /// This property tells the generator what syntax to use for working with dimensions.  If value is True, 
        ///  it will use the FindDimension method, for which the first parameter is the backend name and the second 
        ///  parameter is an output parameter of type Dimension.  If the value is False, indexer will be used.
        /// </summary>
        protected bool UseFindDimensionWithOutputParameter { get; set; }

        /// <summary>
        /// Empty hook that subclasses can override; it runs after the constructor and before "End
        /// Class".
        /// </summary>
        protected virtual void CreateAdditionalRoutines(StringBuilder script)
        {
        }
    }
}
