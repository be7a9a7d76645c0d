/*
 * Generates Visual Basic script text by appending lines to a StringBuilder, indented with the
 * shared m_sIndent value that IncreaseIndent and DecreaseIndent move. WindowInfo decides once
 * whether the standard PK version supports custom sizing, writes the opening of question and
 * dimension condition blocks, and emits cached list functions for the script class. WindowSetInfo
 * and WindowGroupInfo register the script variables their containers expose, each with a VB type,
 * a default and an optional initializer expression. WindowSetInfo also writes shape-flag
 * initialization and, when needed, a look-row function.
 */
using System;

namespace WeltaRiaEditor.PKScriptGenerator
{
    using ZALDETIA.DataServices;
    using ZALDETIA.EDMLCore;
    using ZALDETIA.EDMLCore.Elements.Component;
    using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
    using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
    using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
    using ZALDETIA.EDMLCore.Elements.Mutator;
    using ZALDETIA.EDMLCore.Elements.Property;
    using ZALDETIA.EDMLCore.Elements.Scene;
    using ZALDETIA.EDMLCore.Elements.Value;
    using ZALDETIA.EDMLCore.Elements.Value.FormulaVariable;
    using ZALDETIA.Interop64;
    using WeltaRiaEditor.PKScriptGenerator.WindowScriptGenerationStrategies;
    using ZALDETIA.PriceManager.Common.Constants;
    using ZALDETIA.ThreeD;
    using ZALDETIA.Versioning;
    using CommonLibrary;
    using EDMLLibraries.PK3;
    using EDMLLibraries.PK3.Basic;
    using EDMLLibraries.PK3.Enumerations.Conditions;
    using EDMLLibraries.PK3.Enumerations.MilestoneSchedule;
    using EDMLLibraries.PK3.Enumerations.Mutators.FabricationPartMutator;
    using EDMLLibraries.PK3.Enumerations.Mutators.GlassPartMutator;
    using EDMLLibraries.PK3.Enumerations.Mutators.InputRow;
    using EDMLLibraries.PK3.Enumerations.Mutators.SchedulingRecord;
    using EDMLLibraries.PK3.Enumerations.Properties;
    using EDMLLibraries.PK3.Enumerations.Properties.Input;
    using EDMLLibraries.PK3.Enumerations.Properties.Layout;
    using EDMLLibraries.PK3.Enumerations.Properties.PauseVerification;
    using EDMLLibraries.PK3.Enumerations.Properties.PriceData;
    using EDMLLibraries.PK3.Enumerations.Properties.RuleEffect;
    using EDMLLibraries.PK3.Enumerations.Properties.Window;
    using EDMLLibraries.PK3.Enumerations.Value;
    using EDMLLibraries.PK3.Helper;
    using EDMLLibraries.PK3.Inputs;
    using EDMLLibraries.PK3.Operators;
    using EDMLLibraries.PK3.Outputs;
    using Helper;
    using Microsoft.CSharp;
    using ParaMaster;
    using ParaMaster.PKEngine;
    using ParaMaster.PKEngine.Acoustical;
    using PKScriptConverter;
    using System.CodeDom;
    using System.CodeDom.Compiler;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using Microsoft.VisualBasic;
    using PriceManager.Common.Constants;
    using ProductStandard.BusinessObject;

    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// Container for all information about window objects
        /// </summary>
        protected partial class WindowInfo : VariableContainerClass
        {
            /// <summary>
            /// Caches the answer in m_iSupportsCustomSizingPK as a tri-state: 0 means not yet
            /// computed, 1 supported and 2 unsupported, so the version strings are parsed only on
            /// the first call. A null or empty _standardPKVersion counts as unsupported. Once the
            /// cache holds 1 or 2, a later change to _standardPKVersion is not seen. Because the
            /// method is virtual, a derived container can replace the test.
            /// </summary>
            protected virtual bool SupportsCustomSizingPK()
            {
                if (m_iSupportsCustomSizingPK == 0)
                {
                    // Supported only when the parsed version is equal to or above the fixed
                    // minimum literal. A version text equal to that literal yields 1, while an
                    // empty string short-circuits before any parsing and yields 2.
                    if (!string.IsNullOrEmpty(_standardPKVersion) && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(_standardPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1017.0")))
                    {
                        m_iSupportsCustomSizingPK = 1;
                    }
                    else
                    {
                        m_iSupportsCustomSizingPK = 2;
                    }
                }

                return m_iSupportsCustomSizingPK == 1;
            }

            /// <summary>
            /// Writes the opening of a condition on one question of window oW: the oG and oQ
            /// declarations, the lookup, a Nothing guard with an optional visibility test, and an
            /// inner If holding the comparison. Both If blocks are left open and the indent stays
            /// one level deeper, so the caller must write the body, then the two matching End If
            /// lines, and call DecreaseIndent. searchForQuestion chooses a FindQuestion call over
            /// direct indexing of QuestionGroups and Questions.
            /// </summary>
            private void CreateScriptForQuestionLevelConditionTarget(StringBuilder script, QuestionVariable<Guid> sourceVariable,
                SimpleRuleQuestion sourceRuleQuestion, ConditionTypes conditionType, bool searchForQuestion)
            {
                // Declare Objects
                script.AppendLine(m_sIndent + "Dim oG As QuestionGroup = Nothing");
                script.AppendLine(m_sIndent + "Dim oQ As Question = Nothing");

                if (searchForQuestion)
                {
                    // The generated FindQuestion call receives the group name, the backend name,
                    // oG and oQ; StringInQuotes writes both names as quoted literals.
                    script.AppendLine(m_sIndent + "oW.FindQuestion(" + StringInQuotes(sourceRuleQuestion.GroupName) + ", " + StringInQuotes(sourceVariable.QuestionBackendName) + ", oG, oQ)");
                }
                else
                {
                    script.AppendLine(m_sIndent + "oG = oW.QuestionGroups(" + StringInQuotes(sourceRuleQuestion.GroupName) + ")");
                    // Guards the second lookup, so a missing group leaves oQ as Nothing instead of
                    // indexing a null group in the generated script.
                    script.AppendLine(m_sIndent + "If oG IsNot Nothing Then");
                    IncreaseIndent();
                    script.AppendLine(m_sIndent + "oQ = oG.Questions(" + StringInQuotes(sourceVariable.QuestionBackendName) + ")");
                    DecreaseIndent();
                    script.AppendLine(m_sIndent + "End If ");
                }

                // Then is appended separately so the visibility test can be inserted on the same
                // line. With CheckVisibility set, the line reads If oQ IsNot Nothing AndAlso
                // oQ.Visible Then, and AndAlso keeps Visible from being read on Nothing.
                script.Append(m_sIndent + "If oQ IsNot Nothing");
                if (sourceRuleQuestion.CheckVisibility)
                {
                    script.Append(" AndAlso oQ.Visible");
                }

                script.AppendLine(" Then");

                // Write condition code
                IncreaseIndent();
                script.Append(m_sIndent + "If ");
                // Stays empty when QuestionConditionType matches none of the three cases, and that
                // empty text is then passed on as the comparison value.
                var sComparisonValue = string.Empty;
                switch (sourceRuleQuestion.QuestionConditionType)
                {
                    case QuestionConditionTypes.AnswerName:
                        sComparisonValue = StringInQuotes(sourceRuleQuestion.AnswerName);
                        break;
                    case QuestionConditionTypes.Text:
                        sComparisonValue = StringInQuotes(sourceRuleQuestion.AnswerValue);
                        break;
                    case QuestionConditionTypes.Value:
                        // To avoid globalization issues
                        var vComparisonValue = 0.0f;
                        // Tries the current culture first and falls back to the invariant culture.
                        // Under a culture with a decimal comma, 1,5 parses as 1.5 on the first
                        // try, while 1.5 fails there and is then read as 1.5 by the invariant
                        // attempt. If both attempts fail, TryParse leaves vComparisonValue at 0,
                        // so 0 is written.
                        if (!Single.TryParse(sourceRuleQuestion.AnswerValue, NumberStyles.Float, CultureInfo.CurrentCulture, out vComparisonValue))
                        {
                            Single.TryParse(sourceRuleQuestion.AnswerValue, NumberStyles.Any, CultureInfo.InvariantCulture, out vComparisonValue);
                        }
                        sComparisonValue = FloatConstant(vComparisonValue);
                        break;
                }
                // The left operand is the text oQ followed by the variable's ValueProperty string.
                // The generated comparison and the Then that follows complete the inner If line
                // opened above.
                script.Append(GenerateSingleConditionComparisonScript(conditionType, "oQ" + sourceVariable.ValueVariable.ValueProperty, sComparisonValue));
                script.AppendLine(" Then");
            }

            /// <summary>
            /// Follows the same structure as the question version, but for a dimension of oW: it
            /// declares oDimension, finds it by backend name through FindDimension or by indexing
            /// Dimensions, guards on Nothing and optional visibility, and opens the comparison If.
            /// It also returns with two If blocks open and one extra indent level, for the caller
            /// to close.
            /// </summary>
            private void CreateScriptForDimensionLevelConditionTarget(StringBuilder script, DimensionVariable sourceVariable,
                SimpleRuleQuestion sourceRuleQuestion, ConditionTypes conditionType, bool searchForDimension)
            {
                script.AppendLine(m_sIndent + "Dim oDimension as Dimension = Nothing");

                if (searchForDimension)
                {
                    script.AppendLine(m_sIndent + "oW.FindDimension(" + StringInQuotes(sourceVariable.DimensionBackendName) + ", oDimension)");
                }
                else
                {
                    script.AppendLine(m_sIndent + "oDimension = oW.Dimensions(" + StringInQuotes(sourceVariable.DimensionBackendName) + ")");
                }

                script.Append(m_sIndent + "If oDimension IsNot Nothing");
                if (sourceRuleQuestion.CheckVisibility)
                {
                    script.Append(" AndAlso oDimension.Visible");
                }

                script.AppendLine(" Then");

                // Write condition code
                IncreaseIndent();

                script.Append(m_sIndent + "If ");
                string sComparisonValue = string.Empty;

                switch (sourceRuleQuestion.QuestionConditionType)
                {
                    case QuestionConditionTypes.AnswerName:
                        sComparisonValue = StringInQuotes(sourceRuleQuestion.AnswerName);
                        break;
                    case QuestionConditionTypes.Text:
                        sComparisonValue = StringInQuotes(sourceRuleQuestion.AnswerValue);
                        break;
                    case QuestionConditionTypes.Value:
                        // To avoid globalization issues
                        var vComparisonValue = 0.0f;
                        // Uses the same two-step culture parse as the question version, so an
                        // AnswerValue that cannot be parsed becomes 0.
                        if (!Single.TryParse(sourceRuleQuestion.AnswerValue, NumberStyles.Float, CultureInfo.CurrentCulture, out vComparisonValue))
                        {
                            Single.TryParse(sourceRuleQuestion.AnswerValue, NumberStyles.Any, CultureInfo.InvariantCulture, out vComparisonValue);
                        }
                        sComparisonValue = FloatConstant(vComparisonValue);
                        break;
                }
                // The comparison is made on oDimension followed by ValueProperty, so a dimension
                // source uses the same value-property text as a question source.
                script.Append(GenerateSingleConditionComparisonScript(conditionType, "oDimension" + sourceVariable.ValueVariable.ValueProperty, sComparisonValue));
                script.AppendLine(" Then");
            }

            /// <summary>
            /// Emits a private cached WindowList field and a public getter that fills it on the
            /// first call. The list is therefore built once per script object, and later calls
            /// return the same list. When oWindow, its ParentWindowset or that set's
            /// ParentWindowGroup is Nothing, the cache holds an empty WindowList(0). The field and
            /// function names are fixed, so this should be written at most once per generated
            /// class.
            /// </summary>
            private void CreateFunctionGetAllUnitsAndSubunits(StringBuilder script)
            {
                script.AppendLine(m_sIndent + "Private m_lAllUnitsSubunits As WindowList = Nothing");
                script.AppendLine(m_sIndent + "Public Function GetAllUnitsSubunits() As WindowList");
                IncreaseIndent();
                script.AppendLine(m_sIndent + "If m_lAllUnitsSubunits Is Nothing Then");
                IncreaseIndent();
                // OrElse short-circuits, so each parent is read only after the one before it is
                // known to be non-null.
                script.AppendLine(m_sIndent + "If Me.oWindow Is Nothing OrElse Me.oWindow.ParentWindowset Is Nothing OrElse Me.oWindow.ParentWindowset.ParentWindowGroup Is Nothing Then");
                // The nested lines use four literal spaces rather than another IncreaseIndent
                // call.
                script.AppendLine(m_sIndent + "    m_lAllUnitsSubunits = New WindowList(0)");
                script.AppendLine(m_sIndent + "Else");
                script.AppendLine(m_sIndent + "    m_lAllUnitsSubunits = Me.oWindow.ParentWindowset.ParentWindowGroup.GetAllWindowsAndSubunits(True, True)");
                script.AppendLine(m_sIndent + "End If");
                DecreaseIndent();
                script.AppendLine(m_sIndent + "End If");
                script.AppendLine(m_sIndent + "Return m_lAllUnitsSubunits");
                DecreaseIndent();
                script.AppendLine(m_sIndent + "End Function");
            }
            /// <summary>
            /// Uses the same lazy-cache pattern as GetAllUnitsSubunits, with its own field
            /// m_lAllUnits, but fills it from GetAllWindows() on the window group.
            /// </summary>
            private void CreateFunctionGetAllUnits(StringBuilder script)
            {
                script.AppendLine(m_sIndent + "Private m_lAllUnits As WindowList = Nothing");
                script.AppendLine(m_sIndent + "Public Function GetAllUnits() As WindowList");
                IncreaseIndent();
                script.AppendLine(m_sIndent + "If m_lAllUnits Is Nothing Then");
                IncreaseIndent();
                script.AppendLine(m_sIndent + "If Me.oWindow Is Nothing OrElse Me.oWindow.ParentWindowset Is Nothing OrElse Me.oWindow.ParentWindowset.ParentWindowGroup Is Nothing Then");
                script.AppendLine(m_sIndent + "    m_lAllUnits = New WindowList(0)");
                script.AppendLine(m_sIndent + "Else");
                script.AppendLine(m_sIndent + "    m_lAllUnits = Me.oWindow.ParentWindowset.ParentWindowGroup.GetAllWindows()");
                script.AppendLine(m_sIndent + "End If");
                DecreaseIndent();
                script.AppendLine(m_sIndent + "End If");
                script.AppendLine(m_sIndent + "Return m_lAllUnits");
                DecreaseIndent();
                script.AppendLine(m_sIndent + "End Function");
            }
            /// <summary>
            /// Uses the same lazy-cache pattern, but only oWindow itself must be non-null; the list
            /// comes from oWindow.GetParentWindowAndAllSubUnits().
            /// </summary>
            private void CreateFunctionGetUnitAndSubunits(StringBuilder script)
            {
                script.AppendLine(m_sIndent + "Private m_lUnitSubunits As WindowList = Nothing");
                script.AppendLine(m_sIndent + "Public Function GetUnitAndSubunits() As WindowList");
                IncreaseIndent();
                script.AppendLine(m_sIndent + "If m_lUnitSubunits Is Nothing Then");
                IncreaseIndent();
                script.AppendLine(m_sIndent + "If Me.oWindow Is Nothing Then");
                script.AppendLine(m_sIndent + "    m_lUnitSubunits = New WindowList(0)");
                script.AppendLine(m_sIndent + "Else");
                script.AppendLine(m_sIndent + "    m_lUnitSubunits = Me.oWindow.GetParentWindowAndAllSubUnits()");
                script.AppendLine(m_sIndent + "End If");
                DecreaseIndent();
                script.AppendLine(m_sIndent + "End If");
                script.AppendLine(m_sIndent + "Return m_lUnitSubunits");
                DecreaseIndent();
                script.AppendLine(m_sIndent + "End Function");
            }

            /// <summary>
            /// True only for DoesNotContain, NotEqual and DoesNotConvert; every other
            /// ConditionTypes value returns false.
            /// </summary>
            private bool IsNegativeCondition(ConditionTypes conditionType)
            {
                return (
                    conditionType == ConditionTypes.DoesNotContain ||
                    conditionType == ConditionTypes.NotEqual ||
                    conditionType == ConditionTypes.DoesNotConvert);
            }
        }

        /// <summary>
        /// Container for all information about winset object
        /// </summary>
        protected class WindowSetInfo : VariableContainerClass
        {
            /// <summary>
            /// Set at construction; decides whether GetLookRowForWindow passes the source window or
            /// its main window to the look.
            /// </summary>
            private bool SubUnitConditionUsesUnitGrilles { get; set; }

            /// <summary>
            /// The getter also reports true while IsUsedForLookRow is set, but the setter only
            /// writes the base flag. Setting Used to false therefore does not hide a container that
            /// the look-row function still needs.
            /// </summary>
            public override bool Used
            {
                get
                {
                    return base.Used || IsUsedForLookRow;
                }
                set
                {
                    base.Used = value;
                }
            }

            /// <summary>
            /// When true, CreateAdditionalRoutines emits GetLookRowForWindow and Used reads true.
            /// </summary>
            public bool IsUsedForLookRow { get; set; }

            /// <summary>
            /// The root script variable is windowSet of type AWindowset. Each registered variable
            /// carries a name constant, a VB type, default text and the container name, and most
            /// also carry an initializer expression read from windowSet. The three shape-group
            /// flags and VAR_WSSHAPETYPE_STRING have no expression; CreateBodyInitializeVariables
            /// computes them from the general shape.
            /// </summary>
            public WindowSetInfo(string className, string objectName, bool subUnitConditionUsesUnitGrilles) : base(className, objectName, new ScriptVariable("windowSet", "AWindowset", "Nothing", objectName))
            {
                SubUnitConditionUsesUnitGrilles = subUnitConditionUsesUnitGrilles;
                Variables.Add(new ScriptVariable(VAR_WSSERIES, "Integer", 0.ToString(), objectName, "windowSet.SeriesID"));
                Variables.Add(new ScriptVariable(VAR_WSSHAPE, "WindowTypes", "WindowTypes.NotSet", objectName, "windowSet.Shape"));
                Variables.Add(new ScriptVariable(VAR_WSPTYPE, "ProductTypes", "ProductTypes.NotSpecified", objectName, "windowSet.ProductType"));
                Variables.Add(new ScriptVariable(VAR_WSBASEPTYPE, "ProductTypes", "ProductTypes.NotSpecified", objectName, "windowSet.BaseProductType"));
                Variables.Add(new ScriptVariable(VAR_WSPCONF, "ProductConfigurations", "ProductConfigurations.Standard", objectName, "windowSet.ProductConfiguration"));
                Variables.Add(new ScriptVariable(VAR_WS_SHAPEGROUP_RADIUS, "Boolean", "False", objectName));
                Variables.Add(new ScriptVariable(VAR_WS_SHAPEGROUP_POLY, "Boolean", "False", objectName));
                Variables.Add(new ScriptVariable(VAR_WS_SHAPEGROUP_NONRECT, "Boolean", "False", objectName));
                Variables.Add(new ScriptVariable(VAR_WSSHAPETYPE_STRING, "String", "Nothing", objectName));
                Variables.Add(new ScriptVariable(VAR_WSPTYPE_STRING, "String", "Nothing", objectName, "windowSet.ProductType.ToString()"));
                Variables.Add(new ScriptVariable(VAR_WSSHAPE_STRING, "String", "Nothing", objectName, "windowSet.Shape.ToString()"));
                Variables.Add(new ScriptVariable(VAR_WSBASEPTYPE_STRING, "String", "Nothing", objectName, "windowSet.BaseProductType.ToString()"));
                Variables.Add(new ScriptVariable(VAR_WSSERIES_STRING, "String", "Nothing", objectName, "windowSet.SeriesName"));
                Variables.Add(new ScriptVariable(VAR_WSPRODUCTCONFIGURATION_STRING, "String", "Nothing", objectName, "windowSet.ProductConfiguration.ToString()"));

                // Add generic question variables because used frequently
                QuestionListVariable qlvGeneric = new QuestionListVariable(VAR_WINDOWSET, "AWindowset");
                // Ties the generic list to this container and makes it read questions from the
                // LayoutQuestions property.
                qlvGeneric.ContainerName = objectName;
                qlvGeneric.QuestionsPropertyName = "LayoutQuestions";
                QuestionLists.Add(qlvGeneric);
            }

            /// <summary>
            /// Runs the base initialization first, then writes code for the four shape-derived
            /// variables only if at least one is marked Used, so unused flags add no script lines.
            /// FindVariable should find all four, because the constructor registered them.
            /// </summary>
            protected override void CreateBodyInitializeVariables(StringBuilder script)
            {
                base.CreateBodyInitializeVariables(script);
                ScriptVariable WS_SHAPEGROUP_NONRECT = FindVariable(VAR_WS_SHAPEGROUP_NONRECT);
                ScriptVariable WS_SHAPEGROUP_POLY = FindVariable(VAR_WS_SHAPEGROUP_POLY);
                ScriptVariable WS_SHAPEGROUP_RADIUS = FindVariable(VAR_WS_SHAPEGROUP_RADIUS);
                ScriptVariable WSSHAPETYPE_STRING = FindVariable(VAR_WSSHAPETYPE_STRING);

                if (WS_SHAPEGROUP_NONRECT.Used || WS_SHAPEGROUP_POLY.Used || WS_SHAPEGROUP_RADIUS.Used || WSSHAPETYPE_STRING.Used)
                {
                    script.AppendLine(m_sIndent + "Dim iGenShape as GeneralShapeTypes");
                    // iGenShape is computed once and shared by every flag below. For example, a
                    // Rectangle general shape sets the POLY flag to True and the NONRECT flag to
                    // False, while a Radius shape sets only the RADIUS flag.
                    script.AppendLine(m_sIndent + "iGenShape = SharedLibrary.GetGeneralShape(windowSet.Shape)");

                    if (WS_SHAPEGROUP_RADIUS.Used)
                    {
                        script.AppendLine(m_sIndent + WS_SHAPEGROUP_RADIUS.VariableName + " = (iGenShape = GeneralShapeTypes.Radius)");
                    }

                    if (WS_SHAPEGROUP_POLY.Used)
                    {
                        // In the generated VB, Or between the two comparisons gives True for both
                        // Polygon and Rectangle general shapes.
                        script.AppendLine(m_sIndent + WS_SHAPEGROUP_POLY.VariableName + " = (iGenShape = GeneralShapeTypes.Polygon Or iGenShape = GeneralShapeTypes.Rectangle)");
                    }

                    if (WS_SHAPEGROUP_NONRECT.Used)
                    {
                        script.AppendLine(m_sIndent + WS_SHAPEGROUP_NONRECT.VariableName + " = (iGenShape = GeneralShapeTypes.Polygon)");
                    }

                    if (WSSHAPETYPE_STRING.Used)
                    {
                        // The shape-type string is the name of the general shape value, not of
                        // windowSet.Shape itself.
                        script.AppendLine(m_sIndent + WSSHAPETYPE_STRING.VariableName + " = iGenShape.ToString()");
                    }
                }
            }

            /// <summary>
            /// Replaces the base version without calling it: for the given list, set-question
            /// statements are written first and set-question-value statements second.
            /// </summary>
            protected override void CreateBodyInitializeQuestions(StringBuilder script, QuestionListVariable qlv)
            {
                CreateSetQuestionStatements(script, qlv);
                CreateSetQuestionValueStatements(script, qlv);
            }

            /// <summary>
            /// The base routines are written first; the look-row function is appended only when
            /// IsUsedForLookRow is set.
            /// </summary>
            protected override void CreateAdditionalRoutines(StringBuilder script)
            {
                base.CreateAdditionalRoutines(script);
                if (IsUsedForLookRow)
                {
                    script.AppendLine();
                    script.AppendLine(m_sIndent + "Public Function GetLookRowForWindow(ByVal LookWindowset As WeltaRia.AWindowset, ByVal SourceWindow As WeltaRia.AWindow) As Integer");
                    IncreaseIndent();
                    // The generated function returns -1 when LookWindowset has no Look.
                    script.AppendLine(m_sIndent + "Dim iLookRow As Integer = -1");
                    script.AppendLine(m_sIndent + "Dim oLook As Look = LookWindowset.Look");
                    script.AppendLine(m_sIndent + "If oLook IsNot Nothing Then");
                    IncreaseIndent();
                    if (SubUnitConditionUsesUnitGrilles)
                    {
                        // With this flag set, the window returned by SourceWindow.GetMainWindow()
                        // is passed in place of SourceWindow.
                        script.AppendLine(m_sIndent + "iLookRow = oLook.GetLookRowForWindow(LookWindowset, SourceWindow.GetMainWindow())");
                    }
                    else
                    {
                        script.AppendLine(m_sIndent + "iLookRow = oLook.GetLookRowForWindow(LookWindowset, SourceWindow)");
                    }

                    DecreaseIndent();
                    script.AppendLine(m_sIndent + "End If");
                    script.AppendLine(m_sIndent + "Return iLookRow");
                    DecreaseIndent();
                    // Write End Function
                    script.AppendLine(m_sIndent + "End Function");
                }

            }
        }

        /// <summary>
        /// Container for all information about window group object
        /// </summary>
        protected class WindowGroupInfo : VariableContainerClass
        {
            /// <summary>
            /// The root variable is windowGroup of type AWindowGroup. Width and height come from
            /// GetWidth and GetHeight, and the configurator context comes from WebContext, with
            /// defaults 0, 0 and None.
            /// </summary>
            public WindowGroupInfo(string ClassName, string ObjectName) : base(ClassName, ObjectName, new ScriptVariable("windowGroup", "AWindowGroup", "Nothing", ObjectName))
            {
                Variables.Add(new ScriptVariable(VAR_WGWIDTH, "Single", "0", ObjectName, "windowGroup.GetWidth()"));
                Variables.Add(new ScriptVariable(VAR_WGHEIGHT, "Single", "0", ObjectName, "windowGroup.GetHeight()"));
                Variables.Add(new ScriptVariable(VAR_CONFIGURATORCONTEXT, "TormeVex.WebConfiguratorContext", "TormeVex.WebConfiguratorContext.None", ObjectName, "windowGroup.WebContext"));
            }
        }

        /// <summary>
        /// Holds no logic: it carries six string properties, a SimpleRuleType and four public flag
        /// fields, all freely settable.
        /// </summary>
        private class GenerateDisplayPropertyOverridesScriptParam
        {
            public String suffix
            {
                get;
                set;
            }
            public String methodName
            {
                get;
                set;
            }
            public String paramType
            {
                get;
                set;
            }
            public String paramName
            {
                get;
                set;
            }
            public String conditionClass
            {
                get;
                set;
            }
            public String actionClass
            {
                get;
                set;
            }
            public SimpleRuleTypes SimpleRuleType
            {
                get;
                set;
            }

            public bool useWindowParam;
            public bool useGAParam;
            public bool useGPParam;
            public bool useWrapParam;
        }

        /// <summary>
        /// Receives a single status message string; any method with one string parameter and no
        /// result fits.
        /// </summary>
        public delegate void StatusMessageHandler(string sMsg);
    }
}
