/*
 * Builds VB.NET source text, through CodeDOM, for a class deriving from NonCS_DrawingLogic that
 * overrides GetParametricName and GetParameters, plus GetDetailDrawings when the stored library
 * version allows it. GenerateGeneratedDrawingScriptCompileUnit preprocesses the three rule sets
 * and asks one helper per override for the method and for the private subroutines created for
 * nested sub-rules; GenerateDrawingScript then renders the finished unit to a string. Each helper
 * first calls Clear with its own prefix and sets CurrentRuleType, which also drops the cached
 * custom-function answer. The five variable-container snippets are emitted right after each
 * override, so their text reflects that override's rules. Rule trees are walked depth-first: each
 * rule becomes a condition snippet that assigns a boolean condition variable, followed by an If on
 * that variable. Subroutine calls and parameter lists are patched in only after all rules are
 * generated, once it is known which containers are used.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Linq;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.IO;

using Microsoft.CSharp;
using Microsoft.VisualBasic;

using WeltaRiaEditor.Data;
using ZALDETIA.Versioning;
using System.Globalization;

using Version = System.Version;

namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// Generates script code written in Microsoft VB.NET containing rule logic for relating equipment selections
    /// to drawings.
    /// </summary>
    internal class DrawingScriptGenerator : SimpleRuleScriptGenerator
    {
        public const int PKLIBRARYID_DRAWING = 150;

        /// <summary>
        /// Backing field for CurrentRuleType; SupportsCustomFunctions reads it to choose which
        /// minimum library version applies.
        /// </summary>
        private DrawingRuleTypes m_eCurrentRuleType;
        public DrawingRuleTypes CurrentRuleType
        {
            set
            {
                m_eCurrentRuleType = value;
                // Resetting the cached answer to 0 (not yet evaluated) makes the next
                // SupportsCustomFunctions call check the version again, because detail-drawing
                // rules use a later threshold than the other rule types; without this reset, the
                // answer computed for one override would carry into the next.
                m_iSupportsCustomFunctions = 0;
            }
            get
            {
                return m_eCurrentRuleType;
            }
        }

        /// <summary>
        /// Returns true when the version lies in one of two narrow ranges (builds 1 through 99 of a
        /// fixed four-part prefix under two specific major numbers) or is at or above a third major
        /// number. A version whose major lies between those, or a build outside 1–99, gives false.
        /// A true result adds an int DetailDrawingID parameter to the generated GetParameters
        /// override, to its base call and to its subroutines.
        /// </summary>
        private static bool VersionSupportsVisualization(Version standardPKVersion)
        {
            if ((standardPKVersion >= ApplicationVersioning.CreateVersionFromText("1035.2.1.114.1") && standardPKVersion <= ApplicationVersioning.CreateVersionFromText("1035.2.1.114.99")) ||
                (standardPKVersion >= ApplicationVersioning.CreateVersionFromText("1037.2.1.114.1") && standardPKVersion <= ApplicationVersioning.CreateVersionFromText("1037.2.1.114.99")) ||
                standardPKVersion >= ApplicationVersioning.CreateVersionFromText("1038.0.0.0"))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public DrawingScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess)
            : base(options, dataAccess)
        {
            // Each override helper later calls the two-argument Clear with its own method prefix
            // before generating its rules.
            Clear();
        }

        #region Top Level Script Generation Functions

        /// <summary>
        /// Generates the script for the specified script compile unit.
        /// </summary>
        /// <param name="DrawingScriptUnit">The script compile unit, containing generated code DOM (document object model).</param>
        public string GenerateDrawingScript(CodeCompileUnit DrawingScriptUnit)
        {
            // A new VB provider and string writer are created on every call, so nothing carries
            // over between generated scripts; the provider gets the CompilerVersion option from
            // SourceCodeHelper.
            VBCodeProvider oVBCodeProvider = new VBCodeProvider(new Dictionary<string, string>
            {
                { "CompilerVersion", SourceCodeHelper.CompilerVersion }
            });
            CodeGeneratorOptions oCodeGenOptions = new CodeGeneratorOptions();
            StringWriter oStringWriter = new StringWriter();
            oCodeGenOptions.BracingStyle = "C";
            // Renders the whole unit as text, in the order the members were added: imports, the
            // generated class, and snippet members copied verbatim. The replacements that follow
            // remove every occurrence of the four Option strings anywhere in this text, so those
            // strings must not appear elsewhere in the script.
            oVBCodeProvider.GenerateCodeFromCompileUnit(DrawingScriptUnit, oStringWriter, oCodeGenOptions);

            // OptionStrict and OptionExplicit statements need to be manually removed, since they
            // can only go at the very beginning of the script.  (Even a comment before would be bad.)
            return oStringWriter.ToString()
                .Replace("Option Strict On", "")
                .Replace("Option Strict Off", "")
                .Replace("Option Explicit On", "")
                .Replace("Option Explicit Off", "");
        }

        /// <summary>
        /// Assembles the unit: one unnamed namespace with imports and a single class deriving from
        /// NonCS_DrawingLogic. The order for each override is fixed. The helper runs first, clears
        /// generator state and marks which variable containers its rules use, and only then are the
        /// five container snippets emitted, so each block of snippet text matches the override just
        /// before it. Whether detail drawings are generated is decided by SupportsDetailDrawings,
        /// which reads the stored library version string rather than the oStandardPKVersion
        /// argument that the helpers receive.
        /// </summary>
        public CodeCompileUnit GenerateGeneratedDrawingScriptCompileUnit(
            RuleDefinitionList SetParametricRules,
            List<RuleDefinitionList> ParametricToParametersBinding,
            RuleDefinitionList DetailDrawingDrawingRules,
            Version oStandardPKVersion)
        {
            // All three rule sets are preprocessed before any code is generated, including the
            // detail-drawing rules when their override is later skipped; the middle call receives
            // the whole list of binding lists.
            PreprocessRules(SetParametricRules);
            PreprocessRules(ParametricToParametersBinding);
            PreprocessRules(DetailDrawingDrawingRules);
            CodeCompileUnit unit = new CodeCompileUnit();
            // A CodeNamespace without a name emits its imports and types without an enclosing
            // Namespace block.
            CodeNamespace spc = new CodeNamespace();
            CodeTypeDeclaration generatedType = new CodeTypeDeclaration("GeneratedScript_Drawing");

            // These become VB Imports lines; generated snippets such as the Split call in the
            // lookup code rely on Microsoft.VisualBasic being imported.
            spc.Imports.Add(new CodeNamespaceImport("System"));
            spc.Imports.Add(new CodeNamespaceImport("ZALDETIA"));
            spc.Imports.Add(new CodeNamespaceImport("WeltaRia"));
            spc.Imports.Add(new CodeNamespaceImport("System.Collections"));
            spc.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            spc.Imports.Add(new CodeNamespaceImport("WeltaRia.PKLibrary.CommonConstants"));
            spc.Imports.Add(new CodeNamespaceImport("Microsoft.VisualBasic"));

            generatedType.IsClass = true;
            // Every generated method is marked Overrides and calls the base method of the same
            // name, so each name and signature built below must match an overridable member of
            // NonCS_DrawingLogic for the script to compile.
            generatedType.BaseTypes.Add(new CodeTypeReference("NonCS_DrawingLogic"));

            // Filled by the helper with one private subroutine per rule that has sub-rules; they
            // are added right after the override, so they sit beside it in the class.
            List<CodeMemberMethod> SetParametricRuleFunctions = new List<CodeMemberMethod>();
            generatedType.Members.Add(GenerateGetParametricNameMethodOverride(SetParametricRules, SetParametricRuleFunctions, oStandardPKVersion));
            generatedType.Members.AddRange(SetParametricRuleFunctions.ToArray());
            // The container text is taken right after the GetParametricName helper ran, so it
            // reflects that method's variable usage; the props declarations inside the override
            // name each container's ClassName, so this text must come from the same state.
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_GAVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WrapVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowSetVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowGroupVariables.ToScript().Script));

            // The GetParameters helper resets generator state again before generating, which is
            // why the five container snippets are emitted a second time after it.
            List<CodeMemberMethod> ParametricToParametersBindingFunctions = new List<CodeMemberMethod>();
            generatedType.Members.Add(GenerateGetParametersMethodOverrideWithDetailDrawing(ParametricToParametersBinding, ParametricToParametersBindingFunctions, oStandardPKVersion));
            generatedType.Members.AddRange(ParametricToParametersBindingFunctions.ToArray());
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_GAVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WrapVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowSetVariables.ToScript().Script));
            generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowGroupVariables.ToScript().Script));

            // The GetDetailDrawings override is generated only when the stored library version
            // reaches the detail-drawing threshold; otherwise the class does not override it and
            // the base member applies.
            if (SupportsDetailDrawings())
            {
                List<CodeMemberMethod> DetailDrawingDrawingFunctions = new List<CodeMemberMethod>();
                generatedType.Members.Add(GenerateGetDetailDrawingsMethodOverride(DetailDrawingDrawingRules, DetailDrawingDrawingFunctions, oStandardPKVersion));
                generatedType.Members.AddRange(DetailDrawingDrawingFunctions.ToArray());
                generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowVariables.ToScript().Script));
                generatedType.Members.Add(new CodeSnippetTypeMember(m_GAVariables.ToScript().Script));
                generatedType.Members.Add(new CodeSnippetTypeMember(m_WrapVariables.ToScript().Script));
                generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowSetVariables.ToScript().Script));
                generatedType.Members.Add(new CodeSnippetTypeMember(m_WindowGroupVariables.ToScript().Script));
            }
            // The type is attached to the namespace only after all its members are in place; the
            // returned unit is still a CodeDOM tree, which GenerateDrawingScript turns into text.
            spc.Types.Add(generatedType);
            unit.Namespaces.Add(spc);

            return unit;
        }

        /// <summary>
        /// Builds Public Overrides GetParametricName(window As AWindow, ByRef DrawingInfo As
        /// DrawingInformation). The body holds the base call, then the wrap/GA setup snippet and
        /// the property-object declarations (inserted later), then each rule's condition and If
        /// block. Declarations are inserted after the rules are generated because only then is it
        /// known which containers are Used.
        /// </summary>
        private CodeMemberMethod GenerateGetParametricNameMethodOverride(RuleDefinitionList SetParametricRules, List<CodeMemberMethod> groupSubFunctions, Version oStandardPKVersion)
        {
            Clear("GPN", true);
            // Setting the rule type also clears the cached custom-function answer, so the check
            // below uses the threshold for non-detail rules.
            CurrentRuleType = DrawingRuleTypes.GetCalculateDrawingRules;
            // The condition container and the parameter text must be set before any rule condition
            // is generated below; the text is VB source that builds, from SourceWindow and
            // DrawingInfo, the argument that custom conditions receive.
            m_CustomConditionContainer = m_WindowVariables;
            m_sCustomConditionParams = "new CustomGetParametricNameConditionParam(SourceWindow, DrawingInfo)";
            bool custom = SupportsCustomFunctions();
            m_CustomCalculationContainer = m_WindowVariables;

            //Declare the method
            CodeMemberMethod GetParametricNameMethod = new CodeMemberMethod();
            GetParametricNameMethod.Name = "GetParametricName";
            GetParametricNameMethod.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("AWindow"), PARAM_WINDOW));
            GetParametricNameMethod.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("DrawingInformation"), "DrawingInfo")
            {
                Direction = FieldDirection.Ref
            });
            // DrawingInfo is passed ByRef, so rule assignments to its ParametricName are visible
            // to the caller of the generated method.
            GetParametricNameMethod.Attributes = MemberAttributes.Public | MemberAttributes.Override;

            //Call to super-method at beginning
            IncreaseIndent();
            // The base call is the first statement, so every rule assignment emitted after it
            // overrides whatever the base leaves in DrawingInfo.ParametricName.
            GetParametricNameMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeBaseReferenceExpression(), "GetParametricName"), new CodeArgumentReferenceExpression(PARAM_WINDOW), new CodeArgumentReferenceExpression("DrawingInfo")));
            // We'll insert additional statements in here
            int iInsertLoc = GetParametricNameMethod.Statements.Count;

            bool bHasRuleDefinitions = false;
            // The argument text and the parameter collection are built in step: each name appended
            // to the argument text is declared in the parameter collection at the same position,
            // so every subroutine call lines up with its signature.
            StringBuilder sbSubroutineParameters = new StringBuilder();
            List<CodeConditionStatement> alIfStatementsForGroups = new List<CodeConditionStatement>();
            CodeParameterDeclarationExpressionCollection alRuleLists = new CodeParameterDeclarationExpressionCollection();

            //Since we're using custom window attributes, we need to use the conditions format
            sbSubroutineParameters.Append("SourceWindow, DrawingInfo");
            alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("AWindow"), PARAM_WINDOW));
            alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("DrawingInformation"), "DrawingInfo"));

            // Checks only the top-level count; together with bHasRuleDefinitions it decides
            // whether any setup is inserted. With an empty list the override contains only the
            // base call.
            bool bHasRules = SetParametricRules.Count != 0;

            // Appends each rule to the override. For rules with sub-rules it fills
            // groupSubFunctions and alIfStatementsForGroups in parallel, so the subroutine at
            // index i is the one called from the If at index i.
            GenerateRuleListParametricNameScript(GetParametricNameMethod, SetParametricRules, custom, ref bHasRuleDefinitions, GetParametricNameMethod.Name, groupSubFunctions, alIfStatementsForGroups, oStandardPKVersion);
            if (bHasRuleDefinitions && bHasRules)
            {
                StringBuilder sb = new StringBuilder();

                // The wrap/GA setup snippet goes in first, ahead of the property objects, because
                // those are built from VAR_WINDOW, VAR_WRAP, VAR_GA, VAR_WINDOWSET and
                // VAR_WINDOWGROUP.
                SetWrapGAppFromWindow(sb, false, oStandardPKVersion, string.Empty, null);
                GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeSnippetStatement(sb.ToString()));

                // A container's Used flag was set while conditions were generated. Only containers
                // that some rule referenced get a props object here and a matching parameter in
                // every subroutine.
                if (m_WindowVariables.Used)
                {
                    GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowVariables.ClassName), VAR_PROPS_WIN,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WindowVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOW))));
                    sbSubroutineParameters.Append(", winProps");
                    alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowVariables.ClassName), VAR_PROPS_WIN));
                }

                if (m_WrapVariables.Used)
                {
                    GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WrapVariables.ClassName), VAR_PROPS_WRAP,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WrapVariables.ClassName), new CodeVariableReferenceExpression(VAR_WRAP))));
                    sbSubroutineParameters.Append(", wrapProps");
                    alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WrapVariables.ClassName), VAR_PROPS_WRAP));
                }

                if (m_GAVariables.Used)
                {
                    GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_GAVariables.ClassName), VAR_PROPS_GA,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_GAVariables.ClassName), new CodeVariableReferenceExpression(VAR_GA))));
                    sbSubroutineParameters.Append(", gaProps");
                    alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_GAVariables.ClassName), VAR_PROPS_GA));
                }

                if (m_WindowSetVariables.Used)
                {
                    GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowSetVariables.ClassName), VAR_PROPS_WS,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WindowSetVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOWSET))));
                    sbSubroutineParameters.Append(", wsProps");
                    alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowSetVariables.ClassName), VAR_PROPS_WS));
                }

                if (m_WindowGroupVariables.Used)
                {
                    GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowGroupVariables.ClassName), VAR_PROPS_WG,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WindowGroupVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOWGROUP))));
                    sbSubroutineParameters.Append(", wgProps");
                    alRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowGroupVariables.ClassName), VAR_PROPS_WG));
                }

                // Declared once for the method. Every condition snippet assigns it and the If that
                // follows tests it, so each rule overwrites the previous rule's result.
                GetParametricNameMethod.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(System.Boolean)), VAR_CONDITION));

                // Patching runs after all containers are known, so every subroutine, however
                // deeply nested, gets the same full parameter list. Example: rule R with sub-rules
                // A and B, where A has sub-rule A1, gives subroutines [S_R, S_A] and Ifs [If_R,
                // If_A]. If_R gets the call to S_R and If_A the call to S_A, and each subroutine
                // declares its own condition variable as its first statement.
                for (int i = 0; i < groupSubFunctions.Count; i++)
                {
                    CodeMemberMethod method = groupSubFunctions[i];
                    // The call is appended after any action and comment already in the If, so a
                    // rule's own assignment runs before its sub-rules are evaluated.
                    alIfStatementsForGroups[i].TrueStatements.Add(new CodeSnippetExpression(method.Name + "(" + sbSubroutineParameters.ToString() + ")"));
                    method.Statements.Insert(0, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(System.Boolean)), VAR_CONDITION));
                    method.Parameters.AddRange(alRuleLists);
                }
            }

            return GetParametricNameMethod;
        }

        #endregion

        #region GetParametricName Method Generation Helpers

        /// <summary>
        /// Walks one rule list depth-first. Each rule yields a condition snippet, prefixed with a
        /// newline, and then an If on the condition variable that holds the rule's action. hasRule
        /// becomes true for every rule visited, with or without an action. Actions must be
        /// SetParametricDrawingRuleAction, since the cast throws InvalidCastException otherwise.
        /// methodName is passed down unchanged, so subroutine names are derived from the override's
        /// name and the rule.
        /// </summary>
        private void GenerateRuleListParametricNameScript(CodeMemberMethod method, RuleDefinitionList ruleList,
            bool supportsCustomFunctions, ref bool hasRule, string methodName, List<CodeMemberMethod> functions, List<CodeConditionStatement> ifStatementsForGroups, Version oStandardPKVersion)
        {
            foreach (RuleDefinition rule in ruleList)
            {
                CodeStatementCollection colConditionStatements = new CodeStatementCollection();
                CodeConditionStatement ifSetNameStatement = new CodeConditionStatement();
                hasRule = true;
                String sConditions = Environment.NewLine + this.GenerateCondition(rule, oStandardPKVersion);
                colConditionStatements.Add(new CodeSnippetStatement(sConditions));
                ifSetNameStatement.Condition = new CodeVariableReferenceExpression(VAR_CONDITION);

                // Rules without a scripting action still emit their condition and an empty If,
                // which can hold a subroutine call when the rule has sub-rules.
                if (rule.HasActionForScripting)
                {
                    ifSetNameStatement.TrueStatements.AddRange(GenerateSetParametricStatements((SetParametricDrawingRuleAction)rule.ActionInformation, supportsCustomFunctions));
                }

                method.Statements.AddRange(colConditionStatements);
                method.Statements.Add(ifSetNameStatement);

                if (rule.SubRules.Count > 0)
                {
                    // The subroutine and its If are registered before recursing, so a parent
                    // always comes before its children in both lists; the caller's patch loop
                    // relies on the two lists having the same order.
                    string subroutineName = GetSubroutineName(methodName, rule);
                    CodeMemberMethod subroutine = new CodeMemberMethod();
                    subroutine.Name = subroutineName;
                    subroutine.Attributes = MemberAttributes.Private;

                    string subroutineComment = GetSubroutineCallComment(rule, true);
                    if (subroutineComment != null)
                    {
                        ifSetNameStatement.TrueStatements.Add(new CodeCommentStatement(subroutineComment));
                    }

                    ifStatementsForGroups.Add(ifSetNameStatement);
                    functions.Add(subroutine);

                    // Every subroutine body is written at a fixed eight-space indent whatever the
                    // nesting depth, and the caller's indent is restored afterwards so later
                    // sibling rules keep it.
                    string oldIndent = m_sIndent;
                    m_sIndent = "        ";
                    GenerateRuleListParametricNameScript(subroutine, rule.SubRules, supportsCustomFunctions, ref hasRule, methodName, functions, ifStatementsForGroups, oStandardPKVersion);
                    m_sIndent = oldIndent;
                }
            }
        }

        /// <summary>
        /// Produces DrawingInfo.ParametricName = value. Without a custom function, the value is the
        /// chosen parametric's BackendName as a string literal. With one, it is
        /// Me.CustomValue(functionName, New CustomGetParametricNameValueParam(window,
        /// DrawingInfo)). A custom function used when the library version lacks support raises
        /// NotSupportedException, and the message includes the drawing action ID.
        /// </summary>
        private static CodeStatementCollection GenerateSetParametricStatements(SetParametricDrawingRuleAction action, bool supportsCustomFunctions)
        {
            CodeStatementCollection colSetParam = new CodeStatementCollection();

            CodeExpression sValue;
            if (action.CustomValueFunction == null)
            {
                sValue = new CodePrimitiveExpression(action.DrawingParametric.BackendName);
            }
            else
            {
                if (!supportsCustomFunctions)
                {
                    throw new NotSupportedException("One or more of your rules uses a custom value function. Custom functions are not supported by your version of the standard PK libraries. Use the Environment Management Tool to get an updated version of the standard PK libraries. (drawing rule ID " + action.DrawingActionID + ")");
                }
                CodeExpression[] parameters = {
                                                new CodePrimitiveExpression(action.CustomValueFunction.Name),
                                                new CodeObjectCreateExpression("CustomGetParametricNameValueParam", new CodeArgumentReferenceExpression(PARAM_WINDOW), new CodeArgumentReferenceExpression("DrawingInfo"))
                                            };
                sValue = new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "CustomValue", parameters);
            }
            colSetParam.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "ParametricName"), sValue));

            return colSetParam;
        }

        #endregion

        /// <summary>
        /// Caches a tri-state in m_iSupportsCustomFunctions: 0 means not yet evaluated, 1
        /// supported, 2 not supported. A null or empty stored version always gives not supported.
        /// Detail-drawing rules need a later minimum than the other rule types, so a stored version
        /// of 3.5.1013.0 gives true while generating GetParameters or GetParametricName but false
        /// for GetDetailDrawings.
        /// </summary>
        protected override bool SupportsCustomFunctions()
        {
            if (m_iSupportsCustomFunctions == 0)
            {
                if (m_eCurrentRuleType == DrawingRuleTypes.GetDetailDrawingRules)
                {
                    if (!string.IsNullOrEmpty(m_sStdPKVersion) && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1014.0")))
                    {
                        m_iSupportsCustomFunctions = 1;
                    }
                    else
                    {
                        m_iSupportsCustomFunctions = 2;
                    }
                }
                else
                {
                    if (!string.IsNullOrEmpty(m_sStdPKVersion) && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1013.0")))
                    {
                        m_iSupportsCustomFunctions = 1;
                    }
                    else
                    {
                        m_iSupportsCustomFunctions = 2;
                    }
                }

            }
            return (m_iSupportsCustomFunctions == 1);
        }

        /// <summary>
        /// Uses the same tri-state cache pattern as SupportsCustomFunctions, with the non-detail
        /// threshold; changing CurrentRuleType does not reset this cache. With no stored version
        /// the answer is false and no GetDetailDrawings override is generated.
        /// </summary>
        protected override bool SupportsDetailDrawings()
        {
            if (m_iSupportsDetailDrawings == 0)
            {
                if (!string.IsNullOrEmpty(m_sStdPKVersion) && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1013.0")))
                {
                    m_iSupportsDetailDrawings = 1;
                }
                else
                {
                    m_iSupportsDetailDrawings = 2;
                }

            }
            return (m_iSupportsDetailDrawings == 1);
        }



        #region GetParameters Method Generation Helpers
        /// <summary>
        /// Builds Public Overrides GetParameters(window, ByRef DrawingInfo, plus DetailDrawingID As
        /// Integer on newer versions). Each binding list becomes an If on
        /// DrawingInfo.ParametricName, so parameters are set only for the parametric chosen
        /// earlier. The all-parametrics list (ID 0) is written first inside an always-true If, so
        /// parametric-specific rules written after it can overwrite what it sets. Local
        /// declarations are inserted after generation, once container usage is known.
        /// </summary>
        private CodeMemberMethod GenerateGetParametersMethodOverrideWithDetailDrawing(List<RuleDefinitionList> ParametricToParametersBinding, List<CodeMemberMethod> groupSubFunctions, Version oStandardPKVersion)
        {
            Clear("GPS", true);
            // Setting GetParameterRules clears the cached custom-function answer before it is read
            // below.
            CurrentRuleType = DrawingRuleTypes.GetParameterRules;
            m_CustomConditionContainer = m_WindowVariables;
            m_sCustomConditionParams = "new CustomGetParametersConditionParam(SourceWindow, DrawingInfo)";
            bool custom = SupportsCustomFunctions();
            m_CustomCalculationContainer = m_WindowVariables;

            CodeMemberMethod GetParametersMethodOverride = new CodeMemberMethod();
            StringBuilder sb = null;
            GetParametersMethodOverride.Name = "GetParameters";
            GetParametersMethodOverride.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("AWindow"), PARAM_WINDOW));
            GetParametersMethodOverride.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("DrawingInformation"), "DrawingInfo")
            {
                Direction = FieldDirection.Ref
            });
            // The signature, the base call and the subroutine parameters all test the same version
            // predicate, so the extra DetailDrawingID parameter appears in all three or in none.
            if (VersionSupportsVisualization(oStandardPKVersion))
            {
                GetParametersMethodOverride.Parameters.Add(new CodeParameterDeclarationExpression(typeof(int), "DetailDrawingID"));
            }
            GetParametersMethodOverride.Attributes = MemberAttributes.Public | MemberAttributes.Override;

            IncreaseIndent();
            if (VersionSupportsVisualization(oStandardPKVersion))
            {
                GetParametersMethodOverride.Statements.Add(new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeBaseReferenceExpression(), "GetParameters"), new CodeArgumentReferenceExpression(PARAM_WINDOW), new CodeArgumentReferenceExpression("DrawingInfo"), new CodeArgumentReferenceExpression("DetailDrawingID")));
            }
            else
            {
                GetParametersMethodOverride.Statements.Add(new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeBaseReferenceExpression(), "GetParameters"), new CodeArgumentReferenceExpression(PARAM_WINDOW), new CodeArgumentReferenceExpression("DrawingInfo")));
            }

            // We'll insert additional statements in here
            int iInsertLoc = GetParametersMethodOverride.Statements.Count;

            StringBuilder sbSubroutineParameters = new StringBuilder();
            List<CodeConditionStatement> ifStatementsForGroups = new List<CodeConditionStatement>();
            CodeParameterDeclarationExpressionCollection colRuleLists = new CodeParameterDeclarationExpressionCollection();

            //Since we're using custom window attributes, we need to use the conditions format
            sbSubroutineParameters.Append("SourceWindow, DrawingInfo");
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("AWindow"), PARAM_WINDOW));
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("DrawingInformation"), "DrawingInfo"));
            if (VersionSupportsVisualization(oStandardPKVersion))
            {
                sbSubroutineParameters.Append(", DetailDrawingID");
                colRuleLists.Add(new CodeParameterDeclarationExpression(typeof(int), "DetailDrawingID"));
            }

            //Find the 0 - All Parametric rules which should be set first
            RuleDefinitionList allParametric = ParametricToParametersBinding.FirstOrDefault(p => IsAllParametricsRule(p));
            // Only the first list whose DrawingParametricID is 0 is written here. The loop below
            // skips every list with ID 0, so any further ID-0 list adds no rules. Lists with no ID
            // are treated as parametric-specific.
            bool hasRuleDefinitions = false;
            if (allParametric != null)
            {
                hasRuleDefinitions = WriteRulesForParametrics(groupSubFunctions, oStandardPKVersion, custom, GetParametersMethodOverride, ifStatementsForGroups, allParametric, true);
            }

            // The |= keeps hasRuleDefinitions true once any list has produced a rule. Every list,
            // even one without rules, still adds its If wrapper to the method.
            foreach (RuleDefinitionList oParametricToParameterBinding in ParametricToParametersBinding.Where(p => !IsAllParametricsRule(p)))
            {
                hasRuleDefinitions |= WriteRulesForParametrics(groupSubFunctions, oStandardPKVersion, custom, GetParametersMethodOverride, ifStatementsForGroups, oParametricToParameterBinding);
            }

            // When no list has rules, none of the setup below is inserted, and the override holds
            // only the base call and the If wrappers.
            if (hasRuleDefinitions)
            {
                sb = new StringBuilder();
                SetWrapGAppFromWindow(sb, false, oStandardPKVersion, string.Empty, null);
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeSnippetStatement(sb.ToString()));

                if (m_WindowVariables.Used)
                {
                    GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowVariables.ClassName), VAR_PROPS_WIN,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WindowVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOW))));
                    sbSubroutineParameters.Append(", winProps");
                    colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowVariables.ClassName), VAR_PROPS_WIN));
                }

                if (m_WrapVariables.Used)
                {
                    GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WrapVariables.ClassName), VAR_PROPS_WRAP,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WrapVariables.ClassName), new CodeVariableReferenceExpression(VAR_WRAP))));
                    sbSubroutineParameters.Append(", wrapProps");
                    colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WrapVariables.ClassName), VAR_PROPS_WRAP));
                }

                if (m_GAVariables.Used)
                {
                    GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_GAVariables.ClassName), VAR_PROPS_GA,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_GAVariables.ClassName), new CodeVariableReferenceExpression(VAR_GA))));
                    sbSubroutineParameters.Append(", gaProps");
                    colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_GAVariables.ClassName), VAR_PROPS_GA));
                }

                if (m_WindowSetVariables.Used)
                {
                    GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowSetVariables.ClassName), VAR_PROPS_WS,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WindowSetVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOWSET))));
                    sbSubroutineParameters.Append(", wsProps");
                    colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowSetVariables.ClassName), VAR_PROPS_WS));
                }

                if (m_WindowGroupVariables.Used)
                {
                    GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowGroupVariables.ClassName), VAR_PROPS_WG,
                            new CodeObjectCreateExpression(new CodeTypeReference(m_WindowGroupVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOWGROUP))));
                    sbSubroutineParameters.Append(", wgProps");
                    colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowGroupVariables.ClassName), VAR_PROPS_WG));
                }
                // The condition variable, the three attribute strings, sLookupValue and sValArray
                // are declared for the whole method even when no rule uses a lookup table, because
                // the code from GenerateLookupValue assigns them without declaring them. sValArray
                // is a raw snippet because it is written in VB array syntax.
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(System.Boolean)), VAR_CONDITION));
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), VAR_ATTR1));
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), VAR_ATTR2));
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), VAR_ATTR3));
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), "sLookupValue"));
                GetParametersMethodOverride.Statements.Insert(iInsertLoc++, new CodeSnippetStatement(m_sIndent + "Dim sValArray As String()" + Environment.NewLine));

                // Each subroutine gets the same locals at its start, ahead of its rule statements,
                // plus the shared parameter list, and its call is appended to the If that guards
                // it.
                for (int i = 0; i < groupSubFunctions.Count; i++)
                {
                    CodeMemberMethod method = groupSubFunctions[i];
                    ifStatementsForGroups[i].TrueStatements.Add(new CodeSnippetExpression(method.Name + "(" + sbSubroutineParameters.ToString() + ")"));
                    method.Statements.Insert(0, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(System.Boolean)), VAR_CONDITION));
                    method.Statements.Insert(1, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), VAR_ATTR1));
                    method.Statements.Insert(2, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), VAR_ATTR2));
                    method.Statements.Insert(3, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), VAR_ATTR3));
                    method.Statements.Insert(3, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), "sLookupValue"));
                    method.Statements.Insert(4, new CodeSnippetStatement(m_sIndent + "Dim sValArray As String()"));
                    method.Parameters.AddRange(colRuleLists);
                }
            }
            return GetParametersMethodOverride;
        }

        /// <summary>
        /// A list without a DrawingParametricID value is never treated as the all-parametrics list.
        /// </summary>
        private static bool IsAllParametricsRule(RuleDefinitionList p)
        {
            return p.DrawingParametricID.HasValue && p.DrawingParametricID.Value == 0;
        }

        /// <summary>
        /// Writes one binding list inside its own If. For the all-parametrics list the condition is
        /// the raw text 1=1, which VB always evaluates as true; otherwise it compares
        /// DrawingInfo.ParametricName with the list's DrawingParametricName. The If is added to the
        /// method even when the list is empty, and the return value tells whether any rule was
        /// written.
        /// </summary>
        private bool WriteRulesForParametrics(List<CodeMemberMethod> groupSubFunctions, Version standardPKVersion, bool supportsCustomFunctions, CodeMemberMethod returnValue, List<CodeConditionStatement> alIfStatementsForGroups, RuleDefinitionList alRules, bool isAllParametric = false)
        {
            bool hasRuleDefinitions = false;
            CodeConditionStatement currentWindowIf = new CodeConditionStatement();
            if (isAllParametric)//wrap it with an if(1=1) which will always execute
            {
                // A variable reference expression is printed as its name verbatim, which lets raw
                // VB text stand as the condition.
                currentWindowIf = new CodeConditionStatement(new CodeVariableReferenceExpression("1=1"));
            }
            else
            {
                currentWindowIf.Condition = new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "ParametricName"), CodeBinaryOperatorType.ValueEquality, new CodePrimitiveExpression(alRules.DrawingParametricName));
            }

            // The indent is raised for the If body and lowered afterwards, so the top-level rules
            // of later lists start at the same depth.
            IncreaseIndent();
            // Passing a null method together with the If sends the top-level rules into the If's
            // true branch; recursion for sub-rules passes the subroutine and null instead.
            GenerateRuleListParametersScript(null, currentWindowIf, alRules, supportsCustomFunctions, ref hasRuleDefinitions, returnValue.Name, groupSubFunctions, alIfStatementsForGroups, standardPKVersion);
            DecreaseIndent();
            returnValue.Statements.Add(currentWindowIf);
            return hasRuleDefinitions;
        }


        /// <summary>
        /// Works like the parametric-name walk, but each action must be a
        /// SetParameterValueDrawingRuleAction, and the cast runs before HasActionForScripting is
        /// checked. A ParameterLookupTableID of 0 means a direct value; any other ID reads the
        /// values from the lookup table. Statements go into parametricCheck when it is given,
        /// otherwise into method.
        /// </summary>
        private void GenerateRuleListParametersScript(CodeMemberMethod method, CodeConditionStatement parametricCheck, RuleDefinitionList ruleList, bool supportsCustomFunctions, ref bool hasRule, string methodName, List<CodeMemberMethod> functions, List<CodeConditionStatement> ifStatementsForGroups, Version oStandardPKVersion)
        {
            CodeStatementCollection colConditionStatements;
            CodeConditionStatement ifDrawingStatement;

            foreach (RuleDefinition rule in ruleList)
            {
                colConditionStatements = new CodeStatementCollection();
                ifDrawingStatement = new CodeConditionStatement();
                hasRule = true;
                SetParameterValueDrawingRuleAction action = (SetParameterValueDrawingRuleAction)rule.ActionInformation;

                string sConditions = Environment.NewLine + GenerateCondition(rule, oStandardPKVersion);
                colConditionStatements.Add(new CodeSnippetStatement(sConditions));

                ifDrawingStatement.Condition = new CodeVariableReferenceExpression(VAR_CONDITION);

                if (rule.HasActionForScripting)
                {
                    // A table ID of 0 selects the direct value path.
                    if (action.ParameterLookupTableID == 0)
                    {
                        ifDrawingStatement.TrueStatements.AddRange(GenerateSetParameterValueStatements(action, supportsCustomFunctions));
                    }
                    else
                    {
                        ifDrawingStatement.TrueStatements.AddRange(GenerateLookupValue(action.ParameterLookupTable));
                    }
                }
                // Top-level rules go inside the parametric's If; rules inside a subroutine go
                // straight into the subroutine body.
                if (parametricCheck != null)
                {
                    parametricCheck.TrueStatements.AddRange(colConditionStatements);
                    parametricCheck.TrueStatements.Add(ifDrawingStatement);
                }
                else if (method != null)
                {
                    method.Statements.AddRange(colConditionStatements);
                    method.Statements.Add(ifDrawingStatement);
                }
            
                if (rule.SubRules.Count > 0)
                {
                    // The subroutine is registered before recursion, which keeps subroutines and
                    // their guarding Ifs in the same order for the caller's patch loop; the body
                    // is written at a fixed eight-space indent, and the caller's indent is
                    // restored afterwards.
                    String subroutineName = GetSubroutineName(methodName, rule);
                    CodeMemberMethod subroutine = new CodeMemberMethod();
                    subroutine.Name = subroutineName;
                    subroutine.Attributes = MemberAttributes.Private;

                    string subroutineComment = GetSubroutineCallComment(rule, true);
                    if (subroutineComment != null)
                    {
                        ifDrawingStatement.TrueStatements.Add(new CodeCommentStatement(subroutineComment));
                    }

                    ifStatementsForGroups.Add(ifDrawingStatement);
                    functions.Add(subroutine);

                    string oldIndent = m_sIndent;
                    m_sIndent = "        ";
                    GenerateRuleListParametersScript(subroutine, null, rule.SubRules, supportsCustomFunctions, ref hasRule, methodName, functions, ifStatementsForGroups, oStandardPKVersion);
                    m_sIndent = oldIndent;
                }
            }
        }

        /// <summary>
        /// Emits statements that store a value in DrawingInfo.Parameters under the parameter's
        /// BackendName. String parameters take the literal or Me.CustomValueString(...). Float
        /// parameters take the literal cast to float or Me.CustomValue(...), which may then be
        /// combined with the current value. A custom function without library support throws
        /// NotSupportedException, a missing target parameter throws ApplicationException, and any
        /// other value type throws NotImplementedException.
        /// </summary>
        private static CodeStatementCollection GenerateSetParameterValueStatements(SetParameterValueDrawingRuleAction action, bool supportsCustomFunctions)
        {
            if (action.CustomValueFunction != null && !supportsCustomFunctions)
            {
                throw new NotSupportedException("One or more of your rules uses a custom value function. Custom functions are not supported by your version of the standard PK libraries. Use the Environment Management Tool to get an updated version of the standard PK libraries. (drawing rule ID " + action.DrawingActionID + ")");
            }
            // The custom-function check runs first, so a rule that fails both checks reports the
            // custom-function error.
            if (action.DrawingParameter == null)
            {
                throw new ApplicationException("One or more of your rules are invalid, since the target parameter is no longer available.");
            }
            CodeStatementCollection colSetParam = new CodeStatementCollection();
            CodeExpression sValue = null;
            switch (action.DrawingParameter.ValueType)
            {
                case ParametricParameterValueTypes.String:
                    if (action.CustomValueFunction == null)
                    {
                        sValue = new CodePrimitiveExpression(action.StringValue);
                    }
                    else
                    {
                        CodeExpression[] parameters = {
                                                        new CodePrimitiveExpression(action.CustomValueFunction.Name),
                                                        new CodeObjectCreateExpression("CustomGetParametersValueParam", new CodeArgumentReferenceExpression(PARAM_WINDOW), new CodeArgumentReferenceExpression("DrawingInfo"))
                                                    };
                        sValue = new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "CustomValueString", parameters);
                    }
                    break;
                case ParametricParameterValueTypes.Float:
                    if (action.CustomValueFunction == null)
                    {
                        // The cast to float makes CodeDOM emit a Single literal, the same type
                        // that the lookup path produces with Single.Parse.
                        sValue = new CodePrimitiveExpression((float)action.FloatValue);
                    }
                    else
                    {
                        CodeExpression[] parameters = {
                                                        new CodePrimitiveExpression(action.CustomValueFunction.Name),
                                                        new CodeObjectCreateExpression("CustomGetParametersValueParam", new CodeArgumentReferenceExpression(PARAM_WINDOW), new CodeArgumentReferenceExpression("DrawingInfo"))
                                                    };
                        sValue = new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "CustomValue", parameters);
                    }

                    // Example: DrawingParameterIncrease with FloatValue 2.5 on a parameter whose
                    // BackendName is Width produces DrawingInfo.Parameters.GetFloatValue("Width",
                    // 0) + 2.5. Any action other than the four arithmetic ones, including SET_TO,
                    // stores the value unchanged.
                    CodeBinaryOperatorType boType;
                    switch (action.Action)
                    {
                        case SRActions.DrawingParameterIncrease: // ADD_TO
                            boType = CodeBinaryOperatorType.Add;
                            break;
                        case SRActions.DrawingParameterDecrease: // SUBTRACT_FROM
                            boType = CodeBinaryOperatorType.Subtract;
                            break;
                        case SRActions.DrawingParameterDivide: // DIVIDE_BY
                            boType = CodeBinaryOperatorType.Divide;
                            break;
                        case SRActions.DrawingParameterMultiply: // MULTIPLY_BY
                            boType = CodeBinaryOperatorType.Multiply;
                            break;
                        default: // SET_TO
                            boType = CodeBinaryOperatorType.Assign;
                            break;
                    }
                    // Only the four arithmetic actions read the current value; the literal or
                    // custom value becomes the right operand.
                    if (boType != CodeBinaryOperatorType.Assign)
                    {
                        sValue = new CodeBinaryOperatorExpression(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "GetFloatValue", new CodePrimitiveExpression(action.DrawingParameter.BackendName), new CodePrimitiveExpression(0)), boType, sValue);
                    }
                    break;
                default:
                    throw new NotImplementedException("ParametricParameterValueTypes." + action.DrawingParameter.ValueType.ToString() + " is not implemented.");
            }

            // With custom-function support, the library's AddOrSetValue is emitted; otherwise the
            // script tests Parameters.Contains and calls SetValue or Add. The same flag decides
            // both whether custom values are allowed and which storing call is emitted.
            if (supportsCustomFunctions)
            {
                CodeExpression addOrSetValue = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "AddOrSetValue"), new CodePrimitiveExpression(action.DrawingParameter.BackendName), sValue);
                colSetParam.Add(addOrSetValue);
            }
            else
            {
                CodeExpression setVal = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "SetValue"), new CodePrimitiveExpression(action.DrawingParameter.BackendName), sValue);
                CodeExpression add = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "Add"), new CodePrimitiveExpression(action.DrawingParameter.BackendName), sValue);
                CodeConditionStatement ifContains = new CodeConditionStatement(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "Contains", new CodePrimitiveExpression(action.DrawingParameter.BackendName)));
                ifContains.TrueStatements.Add(setVal);
                ifContains.FalseStatements.Add(add);
                colSetParam.Add(ifContains);
            }

            return colSetParam;
        }

        /// <summary>
        /// Builds VB that reads parameter values from a lookup table. Non-parameter columns form
        /// the key: their values are dealt round-robin into VAR_ATTR1, VAR_ATTR2 and VAR_ATTR3, and
        /// a slot used again is joined with a "||" separator. Example: key columns A, B, C, D, E
        /// give attr1 = A &amp; "||" &amp; D, attr2 = B &amp; "||" &amp; E and attr3 = C.
        /// DataAccess.LookupAttribute receives the three keys and the table's GroupID. A non-empty
        /// result is split on "||", and each piece is stored in column order only if the count
        /// matches.
        /// </summary>
        private CodeStatementCollection GenerateLookupValue(RuleLookup oLookupTable)
        {
            CodeStatementCollection colSetParam = new CodeStatementCollection();
            StringBuilder sbGenerateLookupValue = new StringBuilder();

            bool bGetCat0 = true;
            bool bGetCat1 = true;
            bool bGetCat2 = true;
            int iNext = 1;  // 1 = Cat0, 2 = Cat1, Else = Cat2
            string sSep = " & " + SimpleRuleScriptGenerator.StringInQuotes("||") + " & ";
            string sColPath = string.Empty;
            ScriptVariable sv_Attr1 = new ScriptVariable(VAR_ATTR1, "String", null, null);
            ScriptVariable sv_Attr2 = new ScriptVariable(VAR_ATTR2, "String", null, null);
            ScriptVariable sv_Attr3 = new ScriptVariable(VAR_ATTR3, "String", null, null);
            // Counts the parameter columns; the generated length test compares the split result
            // with this count.
            int iParameterColumnCount = 0;
            CodeStatementCollection ifSubStatements = new CodeStatementCollection();
            CodeStatementCollection colTempSubStatements = new CodeStatementCollection();

            IncreaseIndent();

            #region simple attribute categories
            foreach (RuleLookupColumn rlc in oLookupTable.Columns)
            {
                if (rlc.ColumnType != RuleLookupColumnTypes.ParametricParameter)
                {
                    string sCol = null;
                    ScriptVariable sv_Col = null;

                    #region Get Column String Value from variable
                    // Each case yields sCol, a VB expression that gives the column value as text.
                    // Template, ID and general-question columns wrap their variable in CStr, and
                    // finding a variable marks it Used so that its container is declared in the
                    // override.
                    switch (rlc.ColumnType)
                    {
                        case RuleLookupColumnTypes.Template:
                            switch (rlc.TemplateType)
                            {
                                case TemplateTypes.BaseProductType:
                                    sCol = VAR_BASEPTYPE;
                                    break;
                                case TemplateTypes.ProductConfigurator:
                                    sCol = VAR_PCONF;
                                    break;
                                case TemplateTypes.ProductType:
                                    sCol = VAR_PTYPE;
                                    break;
                                case TemplateTypes.Series:
                                    sCol = VAR_SERIES;
                                    break;
                                case TemplateTypes.Shape:
                                    sCol = VAR_SHAPE;
                                    break;
                                case TemplateTypes.SubunitType:
                                    sCol = VAR_SUTYPE;
                                    break;
                            }

                            sv_Col = m_UnitOrSubunitVariables.FindVariable(sCol);
                            sv_Col.Used = true;
                            sCol = "CStr(" + sv_Col.FullVariableName + ")";
                            break;

                        case RuleLookupColumnTypes.GeneralApplicationID:
                            sv_Col = m_GAVariables.FindVariable(VAR_GAI);
                            sv_Col.Used = true;
                            sCol = "CStr(" + sv_Col.FullVariableName + ")";
                            break;

                        case RuleLookupColumnTypes.GeneralProductID:
                            sv_Col = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                            sv_Col.Used = true;
                            sCol = "CStr(" + sv_Col.FullVariableName + ")";
                            break;

                        case RuleLookupColumnTypes.Question:
                            switch (rlc.SRQ.Type)
                            {
                                case SimpleRuleQuestionTypes.GeneralApplication:
                                    sv_Col = m_GAVariables.FindVariable(VAR_GAI);
                                    sv_Col.Used = true;
                                    sCol = "CStr(" + sv_Col.FullVariableName + ")";
                                    break;

                                case SimpleRuleQuestionTypes.GeneralProduct:
                                    sv_Col = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                                    sv_Col.Used = true;
                                    sCol = "CStr(" + sv_Col.FullVariableName + ")";
                                    break;

                                case SimpleRuleQuestionTypes.ProductConfiguratorQuestion:
                                case SimpleRuleQuestionTypes.ProductTypeQuestion:
                                case SimpleRuleQuestionTypes.SubunitTypeQuestion:
                                case SimpleRuleQuestionTypes.SubunitQuestion:
                                    // Question columns need both a question group and a question;
                                    // a missing one raises ApplicationException naming the lookup
                                    // table.
                                    QuestionListVariable qvList = FindOrCreateQuestionList(rlc.SRQ);
                                    if (qvList == null)
                                    {
                                        throw new ApplicationException("Lookup table " + oLookupTable.Name + " does not specify a question group for one of its question columns");
                                    }
                                    QuestionVariable<Guid> qvQuestion = FindOrCreateQuestion(rlc.SRQ, qvList);
                                    if (qvQuestion == null)
                                    {
                                        throw new ApplicationException("Lookup table " + oLookupTable.Name + " does not specify a question within question group " + qvList.GroupBackendName);
                                    }
                                    QuestionValueVariable qvvVariable = qvQuestion.ValueVariable;
                                    qvvVariable.Used = true;
                                    sCol = qvvVariable.FullVariableName;

                                    // Decimal answers are formatted with "R" and the invariant
                                    // culture, so the key text does not depend on the machine's
                                    // culture settings.
                                    if (qvvVariable.QuestionConditionType == QuestionConditionTypes.Decimal)
                                    {
                                        sCol += ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";
                                    }
                                    break;

                                case SimpleRuleQuestionTypes.Dimension:
                                    sCol = GetRuleLookupColumnDimensionValue(oLookupTable, rlc);
                                    break;

                                case SimpleRuleQuestionTypes.NotSet:
                                    throw new ApplicationException("Lookup table " + oLookupTable.Name + " does not have a question");

                                default:
                                    throw new NotImplementedException("Lookup table " + oLookupTable.Name + " has an unrecognized question type " + rlc.SRQ.Type.ToString());
                            }
                            break;

                        default:
                            throw new NotImplementedException("Lookup table " + oLookupTable.Name + " has an unrecognized column type " + rlc.ColumnType.ToString());
                    }
                    #endregion

                    // iNext cycles through 1, 2, 3, 1 and so on. The first column placed in a slot
                    // assigns it and later ones append with the separator; the bGetCat flags track
                    // which slots are still unfilled.
                    switch (iNext)
                    {
                        case 1:
                            if (bGetCat0)
                            {
                                sbGenerateLookupValue.AppendLine(m_sIndent + sv_Attr1.VariableName + " = " + sCol);
                                bGetCat0 = false;
                            }
                            else
                            {
                                sbGenerateLookupValue.AppendLine(m_sIndent + sv_Attr1.VariableName + " = " + sv_Attr1.VariableName + sSep + sCol);
                            }
                            sv_Attr1.Used = true;
                            iNext = 2;
                            break;
                        case 2:
                            if (bGetCat1)
                            {
                                sbGenerateLookupValue.AppendLine(m_sIndent + sv_Attr2.VariableName + " = " + sCol);
                                bGetCat1 = false;
                            }
                            else
                            {
                                sbGenerateLookupValue.AppendLine(m_sIndent + sv_Attr2.VariableName + " = " + sv_Attr2.VariableName + sSep + sCol);
                            }
                            sv_Attr2.Used = true;
                            iNext = 3;
                            break;
                        default:
                            if (bGetCat2)
                            {
                                sbGenerateLookupValue.AppendLine(m_sIndent + sv_Attr3.VariableName + " = " + sCol);
                                bGetCat2 = false;
                            }
                            else
                            {
                                sbGenerateLookupValue.AppendLine(m_sIndent + sv_Attr3.VariableName + " = " + sv_Attr3.VariableName + sSep + sCol);
                            }
                            sv_Attr3.Used = true;
                            iNext = 1;
                            break;
                    }
                }
                else
                {
                    iParameterColumnCount++;
                }
            }
            // All key assignments go out as one snippet, placed before the lookup call that reads
            // them.
            colSetParam.Add(new CodeSnippetStatement(sbGenerateLookupValue.ToString()));
            #endregion

            #region Now get the look-up value!
            sColPath = "DataAccess.LookupAttribute(";
            // A bGetCat flag that is still true means no column filled that slot, so String.Empty
            // is passed instead of the unassigned variable.
            if (bGetCat0)
            {
                sColPath += "String.Empty";
            }
            else
            {
                sColPath += sv_Attr1.VariableName;
            }

            if (bGetCat1)
            {
                sColPath += ", String.Empty";
            }
            else
            {
                sColPath += ", " + sv_Attr2.VariableName;
            }

            if (bGetCat2)
            {
                sColPath += ", String.Empty";
            }
            else
            {
                sColPath += ", " + sv_Attr3.VariableName;
            }

            // The table's GroupID is written as a quoted string literal and is the last argument.
            sColPath += ", \"" + oLookupTable.GroupID.ToString() + "\")";

            colSetParam.Add(new CodeSnippetStatement(m_sIndent + "sLookupValue = " + sColPath + Environment.NewLine));
            CodeConditionStatement ifLookupValue = new CodeConditionStatement();
            // An empty lookup result skips the whole block and leaves every parameter unchanged.
            ifLookupValue.Condition = new CodeVariableReferenceExpression("sLookupValue <> String.Empty");
            IncreaseIndent();

            ifSubStatements.Add(new CodeSnippetStatement(m_sIndent + "sValArray = Split(sLookupValue, \"||\")" + Environment.NewLine));

            CodeConditionStatement vbLengthTest = new CodeConditionStatement();
            // A row whose piece count differs from the number of parameter columns is ignored as a
            // whole, so a value is never stored under the wrong parameter.
            vbLengthTest.Condition = new CodeVariableReferenceExpression("sValArray.Length = " + iParameterColumnCount.ToString());
            ifSubStatements.Add(vbLengthTest);

            int iColNum = 0;
            string sDimVal = "";
            // Parameter columns are numbered in table order and key columns are skipped, so piece
            // i of the split row goes to the i-th parameter column. Float columns are parsed with
            // Single.Parse in the invariant culture; other types use the piece text as it is.
            foreach (RuleLookupColumn rlc in oLookupTable.Columns)
            {
                if (rlc.ColumnType == RuleLookupColumnTypes.ParametricParameter)
                {
                    switch (rlc.ParametricParameterType)
                    {
                        case ParametricParameterValueTypes.Float:
                            sDimVal = "Single.Parse(sValArray(" + iColNum.ToString() + "), System.Globalization.CultureInfo.InvariantCulture)";
                            break;
                        default:
                            sDimVal = "sValArray(" + iColNum.ToString() + ")";
                            break;
                    }

                    // SupportsCustomFunctions returns its cached answer here, and that answer
                    // picks either AddOrSetValue or the Contains/SetValue/Add form, the same as
                    // for direct values.
                    if (SupportsCustomFunctions())
                    {
                        // The parsing expression is wrapped as an argument reference so that
                        // CodeDOM prints it verbatim.
                        CodeExpression addOrSetValue = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "AddOrSetValue"), new CodePrimitiveExpression(rlc.ParametricParameterName), new CodeArgumentReferenceExpression(sDimVal));
                        colTempSubStatements.Add(addOrSetValue);
                    }
                    else
                    {
                        CodeExpression setVal = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "SetValue"), new CodePrimitiveExpression(rlc.ParametricParameterName), new CodeArgumentReferenceExpression(sDimVal));
                        CodeExpression add = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "Add"), new CodePrimitiveExpression(rlc.ParametricParameterName), new CodeArgumentReferenceExpression(sDimVal));
                        CodeConditionStatement ifContains = new CodeConditionStatement(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("DrawingInfo"), "Parameters"), "Contains", new CodePrimitiveExpression(rlc.ParametricParameterName)));
                        ifContains.TrueStatements.Add(setVal);
                        ifContains.FalseStatements.Add(add);
                        colTempSubStatements.Add(ifContains);
                    }
                    iColNum++;
                }
            }

            // The two decreases balance the two increases made in this method, so the caller's
            // indent is unchanged on return.
            DecreaseIndent();
            DecreaseIndent();
            // The assignments are attached to the length test, and the split and test to the
            // non-empty check, only after every column has been processed.
            vbLengthTest.TrueStatements.AddRange(colTempSubStatements);
            ifLookupValue.TrueStatements.AddRange(ifSubStatements);
            colSetParam.Add(ifLookupValue);
            #endregion

            return colSetParam;
        }
        #endregion

        #region GetDetailDrawings Method Generation Helpers

        /// <summary>
        /// Builds Public Overrides Function GetDetailDrawings(window As AWindow) As
        /// DrawingSectionList. It starts from the base result, or a new list when that is Nothing,
        /// appends a DrawingSection for each matching rule, and returns the list. Unlike the other
        /// overrides, it declares all five property objects whatever the rules use and passes
        /// subroutines a fixed argument list, so nothing is inserted after generation.
        /// </summary>
        private CodeMemberMethod GenerateGetDetailDrawingsMethodOverride(IEnumerable<RuleDefinition> DetailDrawingDrawingRules, List<CodeMemberMethod> groupSubFunctions, Version oStandardPKVersion)
        {
            Clear("GDD", true);
            CodeMemberMethod GetDetailDrawingsMethodOverride = new CodeMemberMethod();
            CurrentRuleType = DrawingRuleTypes.GetDetailDrawingRules;
            // The custom condition container and parameter text are assigned only when
            // detail-drawing rules support custom functions; otherwise they are not set here.
            if (SupportsCustomFunctions())
            {
                m_CustomConditionContainer = m_WindowVariables;
                m_sCustomConditionParams = "new CustomGetDetailDrawingsConditionParam(SourceWindow)";
            }
            m_CustomCalculationContainer = m_WindowVariables;

            GetDetailDrawingsMethodOverride.Name = "GetDetailDrawings";
            GetDetailDrawingsMethodOverride.Parameters.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("AWindow"), PARAM_WINDOW));
            GetDetailDrawingsMethodOverride.Attributes = MemberAttributes.Public | MemberAttributes.Override;
            GetDetailDrawingsMethodOverride.ReturnType = new CodeTypeReference("DrawingSectionList");

            // The indent is set directly to eight spaces rather than raised, so this method's
            // statements do not depend on the indent left by earlier overrides.
            m_sIndent = "        ";

            StringBuilder sb = new StringBuilder();
            SetWrapGAppFromWindow(sb, false, oStandardPKVersion, string.Empty, null);
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeSnippetStatement(sb.ToString()));

            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowVariables.ClassName), VAR_PROPS_WIN,
                new CodeObjectCreateExpression(new CodeTypeReference(m_WindowVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOW))));
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(m_WrapVariables.ClassName), VAR_PROPS_WRAP,
                new CodeObjectCreateExpression(new CodeTypeReference(m_WrapVariables.ClassName), new CodeVariableReferenceExpression(VAR_WRAP))));
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(m_GAVariables.ClassName), VAR_PROPS_GA,
                new CodeObjectCreateExpression(new CodeTypeReference(m_GAVariables.ClassName), new CodeVariableReferenceExpression(VAR_GA))));
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowSetVariables.ClassName), VAR_PROPS_WS,
                new CodeObjectCreateExpression(new CodeTypeReference(m_WindowSetVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOWSET))));
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(m_WindowGroupVariables.ClassName), VAR_PROPS_WG,
                new CodeObjectCreateExpression(new CodeTypeReference(m_WindowGroupVariables.ClassName), new CodeVariableReferenceExpression(VAR_WINDOWGROUP))));
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(System.Boolean)), VAR_CONDITION));
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference("DrawingSectionList"), "oDetailDrawingDrawingSections"));

            GetDetailDrawingsMethodOverride.Statements.Add(new CodeVariableDeclarationStatement("DrawingSection", "oDrawingSection"));

            // The base result is the starting list, so sections the base produced stay ahead of
            // those added by rules.
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("oDetailDrawingDrawingSections"), new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeBaseReferenceExpression(), "GetDetailDrawings"), new CodeArgumentReferenceExpression(PARAM_WINDOW))));
            // Renders as an Is Nothing test, so the later Add calls always have a list to add to.
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodeVariableReferenceExpression("oDetailDrawingDrawingSections"), CodeBinaryOperatorType.IdentityEquality, new CodePrimitiveExpression(null)), new CodeStatement[] { new CodeAssignStatement(new CodeVariableReferenceExpression("oDetailDrawingDrawingSections"), new CodeObjectCreateExpression("DrawingSectionList")) }));

            StringBuilder sbSubroutineParameters = new StringBuilder();
            List<CodeConditionStatement> ifStatementsForGroups = new List<CodeConditionStatement>();
            CodeParameterDeclarationExpressionCollection colRuleLists = new CodeParameterDeclarationExpressionCollection();

            //Since we're using custom window attributes, we need to use the conditions format
            sbSubroutineParameters.Append("SourceWindow, oDetailDrawingDrawingSections");

            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("AWindow"), PARAM_WINDOW));
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference("DrawingSectionList"), "oDetailDrawingDrawingSections"));

            // Subroutines receive the list and all five property objects, in the same order as the
            // parameter collection built below; detail-drawing subroutines get no DrawingInfo.
            sbSubroutineParameters.Append(", winProps");
            sbSubroutineParameters.Append(", wrapProps");
            sbSubroutineParameters.Append(", gaProps");
            sbSubroutineParameters.Append(", wsProps");
            sbSubroutineParameters.Append(", wgProps");

            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowVariables.ClassName), VAR_PROPS_WIN));
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WrapVariables.ClassName), VAR_PROPS_WRAP));
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_GAVariables.ClassName), VAR_PROPS_GA));
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowSetVariables.ClassName), VAR_PROPS_WS));
            colRuleLists.Add(new CodeParameterDeclarationExpression(new CodeTypeReference(m_WindowGroupVariables.ClassName), VAR_PROPS_WG));

            //Control Code Statements appear above... Insert Custom statements afterward, before outgoing return statement and if logic

            GenerateRuleListDetailsScript(GetDetailDrawingsMethodOverride, DetailDrawingDrawingRules, GetDetailDrawingsMethodOverride.Name, groupSubFunctions, ifStatementsForGroups, oStandardPKVersion);
            // Patching works as in the other overrides, and each subroutine also declares its own
            // oDrawingSection. The Return statement is appended after every rule's If, so it is
            // always the last statement.
            for (int i = 0; i < groupSubFunctions.Count; i++)
            {
                CodeMemberMethod method = groupSubFunctions[i];
                ifStatementsForGroups[i].TrueStatements.Add(new CodeSnippetExpression(method.Name + "(" + sbSubroutineParameters.ToString() + ")"));
                method.Statements.Insert(0, new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(System.Boolean)), VAR_CONDITION));
                method.Statements.Insert(1, new CodeVariableDeclarationStatement("DrawingSection", "oDrawingSection"));
                method.Parameters.AddRange(colRuleLists);
            }
            GetDetailDrawingsMethodOverride.Statements.Add(new CodeMethodReturnStatement(new CodeVariableReferenceExpression("oDetailDrawingDrawingSections")));
            return GetDetailDrawingsMethodOverride;
        }

        /// <summary>
        /// Walks detail-drawing rules depth-first. Each matching rule with a scripting action
        /// creates a DrawingSection, adds it to the returned list and adds the window to it. It can
        /// attach an EDML model instance and an image layer, and then sets the 3D, RunParametric
        /// and Web3D flags. Unlike the other walks, it sets no has-rule flag.
        /// </summary>
        private void GenerateRuleListDetailsScript(CodeMemberMethod method, IEnumerable<RuleDefinition> ruleList, string methodName, List<CodeMemberMethod> functions, List<CodeConditionStatement> ifStatementsForGroups, Version oStandardPKVersion)
        {
            foreach (RuleDefinition rule in ruleList)
            {
                CodeStatementCollection colConditionStatements = new CodeStatementCollection();
                CodeConditionStatement ifDetailStatement = new CodeConditionStatement();

                string sConditions = Environment.NewLine + GenerateCondition(rule, oStandardPKVersion);
                colConditionStatements.Add(new CodeSnippetStatement(sConditions));
                ifDetailStatement.Condition = new CodeVariableReferenceExpression(VAR_CONDITION);

                DetailDrawingDrawingRuleAction action = rule.ActionInformation as DetailDrawingDrawingRuleAction;
                if (rule.HasActionForScripting)
                {
                    if (!string.IsNullOrEmpty(action.EDMLModelName))
                    {
                        // The model type is EDMLClasses plus EDMLModelName, so the script compiles
                        // only if such a class exists. A Dim inside a VB If block is scoped to
                        // that block, so several rules can repeat it without clashing.
                        ifDetailStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference("EDMLClasses." + action.EDMLModelName), "oEDMLModel"));
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("oEDMLModel"), new CodeObjectCreateExpression("EDMLClasses." + action.EDMLModelName)));
                    }

                    ifDetailStatement.TrueStatements.AddRange(GenerateSetDetailDrawingDrawingStatements(action));
                    // Inside subroutines, PARAM_WINDOW refers to their parameter of the same name,
                    // which the patch loop declares.
                    ifDetailStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "Windows"), "Add", new CodeVariableReferenceExpression(PARAM_WINDOW)));

                    // The model is assigned only after the section has been created by the
                    // statements above, because oDrawingSection does not hold the new section
                    // before then.
                    if (!string.IsNullOrEmpty(action.EDMLModelName))
                    {
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "EDMLModel"), new CodeVariableReferenceExpression("oEDMLModel")));
                    }

                    if (!string.IsNullOrEmpty(action.ImageName))
                    {
                        // The image path joins the data access's configurator images relative path
                        // and the image name by plain concatenation; the image is wrapped in a
                        // layer named DrawingImage, which is then assigned to the section's Image.
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "ImageName"), new CodePrimitiveExpression(action.ImageName)));
                        ifDetailStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(string)), "sPKImagePath"));
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("sPKImagePath"), new CodeVariableReferenceExpression("SourceWindow.DataAccess.ConfiguratorImagesRelativePath + oDrawingSection.ImageName")));
                        ifDetailStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference("ZALDETIA.Controls.RenderControl.Primes.DrawImage"), "oDrawImage"));
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("oDrawImage"), new CodeObjectCreateExpression("ZALDETIA.Controls.RenderControl.Primes.DrawImage", new CodeVariableReferenceExpression("sPKImagePath"))));
                        ifDetailStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference("ZALDETIA.Controls.RenderControl.Primes.LayerContainer"), "oLayer"));
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("oLayer"), new CodeObjectCreateExpression("ZALDETIA.Controls.RenderControl.Primes.LayerContainer", new CodePrimitiveExpression("DrawingImage"))));
                        ifDetailStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oLayer"), "AddPrime", new CodeVariableReferenceExpression("oDrawImage")));
                        ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "Image"), new CodeVariableReferenceExpression("oLayer")));
                    }

                    // These three flags are written for every rule with an action, copied as
                    // literals from the rule's action.
                    ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "Is3D"), new CodePrimitiveExpression(action.Is3D)));
                    ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "RunParametric"), new CodePrimitiveExpression(action.RunParametric)));
                    ifDetailStatement.TrueStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oDrawingSection"), "IsWeb3D"), new CodePrimitiveExpression(action.IsWeb3D)));
                }

                method.Statements.AddRange(colConditionStatements);
                method.Statements.Add(ifDetailStatement);

                if (rule.SubRules.Count > 0)
                {
                    string subroutineName = GetSubroutineName(methodName, rule);
                    CodeMemberMethod subroutine = new CodeMemberMethod();
                    subroutine.Name = subroutineName;
                    subroutine.Attributes = MemberAttributes.Private;

                    string subroutineComment = GetSubroutineCallComment(rule, true);
                    if (subroutineComment != null)
                    {
                        ifDetailStatement.TrueStatements.Add(new CodeCommentStatement(subroutineComment));
                    }

                    ifStatementsForGroups.Add(ifDetailStatement);
                    functions.Add(subroutine);

                    // Sub-rule subroutines are written at a fixed eight-space indent, and the
                    // caller's indent is restored afterwards for later sibling rules.
                    string oldIndent = m_sIndent;
                    m_sIndent = "        ";
                    GenerateRuleListDetailsScript(subroutine, rule.SubRules, methodName, functions, ifStatementsForGroups, oStandardPKVersion);
                    m_sIndent = oldIndent;
                }
            }
        }

        /// <summary>
        /// Assigns a new section to oDrawingSection and adds it to oDetailDrawingDrawingSections,
        /// so both names must be declared in the method that receives these statements, as they are
        /// in the override and in its patched subroutines.
        /// </summary>
        private static CodeStatementCollection GenerateSetDetailDrawingDrawingStatements(DetailDrawingDrawingRuleAction action)
        {
            CodeStatementCollection colStatements = new CodeStatementCollection();
            colStatements.AddRange(GenerateNewDrawingSectionStatement(action.DetailDrawing));
            colStatements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oDetailDrawingDrawingSections"), "Add", new CodeVariableReferenceExpression("oDrawingSection")));
            return colStatements;
        }

        private static CodeStatementCollection GenerateNewDrawingSectionStatement(DetailDrawing dd)
        {
            CodeStatementCollection colStatements = new CodeStatementCollection();
            // The constructor receives a leading 0, the drawing's name, its two line-item flags
            // and three fixed boolean literals; what each position means is defined by
            // DrawingSection.
            CodeExpression[] parameters = {
                                            new CodePrimitiveExpression(0),
                                            new CodePrimitiveExpression(dd.Name),
                                            new CodePrimitiveExpression(dd.SaveToLineItem),
                                            new CodePrimitiveExpression(dd.PrimaryOnLineItem),
                                            new CodePrimitiveExpression(true),
                                            new CodePrimitiveExpression(false),
                                            new CodePrimitiveExpression(false)
                                        };
            colStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("oDrawingSection"), new CodeObjectCreateExpression("DrawingSection", parameters)));
            colStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("oDrawingSection"), "DesignPointDetail"), new CodePrimitiveExpression(dd.DesignPointDetail)));
            colStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("oDrawingSection"), "DetailsDrawingsID"), new CodePrimitiveExpression(dd.ID)));
            // dd.Type.ToString() gives the enum member's name, emitted as
            // DrawingSectionType.<name>, so the script's DrawingSectionType needs a member with
            // exactly that name.
            colStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("oDrawingSection"), "Type"), new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("DrawingSectionType"), dd.Type.ToString())));
            colStatements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression("oDrawingSection"), "DisplayOrder"), new CodePrimitiveExpression(dd.DisplayOrder)));
            return colStatements;
        }
        #endregion
    }
}
