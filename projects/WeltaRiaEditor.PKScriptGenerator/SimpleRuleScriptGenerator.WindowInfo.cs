using System;
using System.Text;
using WeltaRiaEditor;


namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// This class will generate script code for the simple rule format
    /// </summary>
    partial class SimpleRuleScriptGenerator : RuleScriptGeneratorBase
    {
        protected partial class WindowInfo : VariableContainerClass
        {
            /// <summary>
            /// This is the string equivelant of the standard product version (this is used for standard checking)
            /// </summary>
            private string _standardPKVersion = string.Empty;

            public WindowInfo(string ClassName, string ObjectName, string standardPKVersion, bool subUnitConditionUsesUnitGrilles)
                : base(ClassName, ObjectName, new ScriptVariable("oWindow", "AWindow", "Nothing", ObjectName))
            {

                // This flag decides whether location, grille app, grille pattern and glass data
                // are read from the unit or taken through the parent or main window.
                this.SubUnitConditionUsesUnitGrilles = subUnitConditionUsesUnitGrilles;
                _standardPKVersion = standardPKVersion;

                // use old method of getting dimension
                UseFindDimensionWithOutputParameter = true;


                // initialize all of the variables in the class
                this.Variables.Add(new ScriptVariable(VAR_SERIES, "Integer", System.Convert.ToInt32(0).ToString(), ObjectName, "oWindow.SeriesID"));
                this.Variables.Add(new ScriptVariable(VAR_SHAPE, "WindowTypes", "WindowTypes.NotSet", ObjectName, "oWindow.Shape"));
                this.Variables.Add(new ScriptVariable(VAR_PTYPE, "ProductTypes", "ProductTypes.NotSpecified", ObjectName, "oWindow.ProductType"));
                this.Variables.Add(new ScriptVariable(VAR_BASEPTYPE, "ProductTypes", "ProductTypes.NotSpecified", ObjectName, "oWindow.BaseProductType"));
                this.Variables.Add(new ScriptVariable(VAR_PCONF, "ProductConfigurations", "ProductConfigurations.Standard", ObjectName, "oWindow.ProductConfiguration"));
                // if it is a sub-unit generate script to get the values from the main window
                if (SubUnitConditionUsesUnitGrilles)
                    this.Variables.Add(new ScriptVariable(VAR_WINLOC, "StandardWindowLocations", "StandardWindowLocations.NotSpecified", ObjectName, "oWindow.GetMainWindow().WindowLocation"));
                else
                    this.Variables.Add(new ScriptVariable(VAR_WINLOC, "StandardWindowLocations", "StandardWindowLocations.NotSpecified", ObjectName, "oWindow.WindowLocation"));
                this.Variables.Add(new ScriptVariable(VAR_SUNAME, "String", "Nothing", ObjectName, "oWindow.SubUnitName"));
                this.Variables.Add(new ScriptVariable(VAR_SUTYPE, "SubUnitTypes", "SubUnitTypes.NotSpecified", ObjectName, "oWindow.SubUnitType"));


                // we need these variables to be able to determine what grid the unit's glass belongs to
                this.Variables.Add(new ScriptVariable(VAR_PTYPE_STRING, "String", "Nothing", ObjectName, "oWindow.ProductType.ToString()"));
                this.Variables.Add(new ScriptVariable(VAR_SHAPE_STRING, "String", "Nothing", ObjectName, "oWindow.Shape.ToString()"));
                this.Variables.Add(new ScriptVariable(VAR_BASEPTYPE_STRING, "String", "Nothing", ObjectName, "oWindow.BaseProductType.ToString()"));
                this.Variables.Add(new ScriptVariable(VAR_SERIES_STRING, "String", "Nothing", ObjectName, "oWindow.SeriesName"));
                this.Variables.Add(new ScriptVariable(VAR_SUTYPE_STRING, "String", "Nothing", ObjectName, "oWindow.SubUnitType.ToString()"));
                this.Variables.Add(new ScriptVariable(VAR_PRODUCTCONFIGURATION_STRING, "String", "Nothing", ObjectName, "oWindow.ProductConfiguration.ToString()"));

                // These variables have no property expression. They are set in
                // CreateBodyInitializeVariables, and only when a rule uses them.
                this.Variables.Add(new ScriptVariable(VAR_GAI, "Integer", System.Convert.ToInt32(0).ToString(), ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_GPI, "Integer", System.Convert.ToInt32(0).ToString(), ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_GA_STRING, "String", "Nothing", ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_GP_STRING, "String", "Nothing", ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_SHAPEGROUP_RADIUS, "Boolean", "False", ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_SHAPEGROUP_POLY, "Boolean", "False", ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_SHAPEGROUP_NONRECT, "Boolean", "False", ObjectName));
                this.Variables.Add(new ScriptVariable(VAR_SHAPETYPE_STRING, "String", "Nothing", ObjectName));

                this.Variables.Add(new ScriptVariable(VAR_CSIZING, "Integer", System.Convert.ToInt32(0).ToString(), ObjectName));

                this.Variables.Add(new ScriptVariable(VAR_GLASS_LIST, "GlassList", "New GlassList()", ObjectName));

            }


            #region Script creation methods
            /// <summary>
            /// The base statements run first, so every variable declared in the constructor exists
            /// before the derived values below are assigned to it.
            /// </summary>
            protected override void CreateBodyInitializeVariables(StringBuilder script)
            {
                // call base class to create the statements
                base.CreateBodyInitializeVariables(script);

                // if the any shape groups are used, then define initialize them
                ScriptVariable svNonRectangluar = this.FindVariable(VAR_SHAPEGROUP_NONRECT);
                ScriptVariable svPolygon = this.FindVariable(VAR_SHAPEGROUP_POLY);
                ScriptVariable svRadius = this.FindVariable(VAR_SHAPEGROUP_RADIUS);
                ScriptVariable svGenShapeType = this.FindVariable(VAR_SHAPETYPE_STRING);
                // The general shape is computed once and shared by every shape group flag. It is
                // only declared when at least one of them is used, which keeps iGenShape from
                // being declared in scripts that do not need it.
                if (svNonRectangluar.Used || svPolygon.Used || svRadius.Used || svGenShapeType.Used)
                {
                    script.AppendLine(this.m_sIndent + "Dim iGenShape as GeneralShapeTypes");   // for speed
                    script.AppendLine(this.m_sIndent + "iGenShape = SharedLibrary.GetGeneralShape(oWindow.Shape)");    // for speed

                    if (svRadius.Used)
                    {
                        script.AppendLine(this.m_sIndent + svRadius.VariableName + " = (iGenShape = GeneralShapeTypes.Radius)");
                    }

                    if (svPolygon.Used)
                    {
                        // This flag is true for both polygon and rectangle general shapes. The
                        // nonrectangular flag below is true for polygon only. The window level
                        // loop comparison uses the same grouping.
                        script.AppendLine(this.m_sIndent + svPolygon.VariableName + " = (iGenShape = GeneralShapeTypes.Polygon Or iGenShape = GeneralShapeTypes.Rectangle)");
                    }

                    if (svNonRectangluar.Used)
                    {
                        script.AppendLine(this.m_sIndent + svNonRectangluar.VariableName + " = (iGenShape = GeneralShapeTypes.Polygon)");
                    }

                    if (svGenShapeType.Used)
                    {
                        script.AppendLine(this.m_sIndent + svGenShapeType.VariableName + " = iGenShape.ToString()");
                    }
                }

                // Use custom call sizing
                svPolygon = this.FindVariable(VAR_CSIZING);
                if (svPolygon.Used)
                {
                    script.AppendLine(this.m_sIndent + "Dim DCallWidth As Dimension = Nothing");
                    script.AppendLine(this.m_sIndent + "Dim DCallHeight As Dimension = Nothing");
                    script.AppendLine(this.m_sIndent + "Dim CallSizeWindow As AWindow = Nothing");
                    script.AppendLine(this.m_sIndent + "Dim NextWindow As AWindow = oWindow");
                    // The loop walks up the parent chain from this window and stops at the first
                    // window that has a call width dimension. CallSizeWindow is left pointing at
                    // that window. If no window in the chain has one, DCallWidth stays Nothing and
                    // the unit counts as custom in both directions.
                    script.AppendLine(this.m_sIndent + "While DCallWidth Is Nothing And Not NextWindow Is Nothing");
                    script.AppendLine(this.m_sIndent + "    CallSizeWindow = NextWindow");
                    script.AppendLine(this.m_sIndent + "    DCallWidth = NextWindow.Dimensions(CallWidthDimensionName)");
                    // The height is read from the same window as the width, so the pair always
                    // comes from one level of the parent chain. A missing height is never looked
                    // up further up the chain.
                    script.AppendLine(this.m_sIndent + "    DCallHeight = NextWindow.Dimensions(CallHeightDimensionName)");
                    script.AppendLine(this.m_sIndent + "    NextWindow = NextWindow.ParentWindow");
                    script.AppendLine(this.m_sIndent + "End While");
                    // Without custom sizing support, custom is decided by comparing the dimension
                    // value with a fixed value. With support, the decision goes to the shared
                    // helper, which also receives the window the dimension was found on. A missing
                    // dimension counts as custom on both paths.
                    if (!SupportsCustomSizingPK())
                    {
                        script.AppendLine(this.m_sIndent + "Dim bCustomWidth As Boolean = DCallWidth Is Nothing OrElse DCallWidth.Value = -99.0F");
                        script.AppendLine(this.m_sIndent + "Dim bCustomHeight As Boolean = DCallHeight Is Nothing OrElse DCallHeight.Value = -99.0F");
                    }
                    else
                    {
                        script.AppendLine(this.m_sIndent + "Dim bCustomWidth As Boolean = DCallWidth Is Nothing OrElse SharedLibrary.QnAHelpers.CustomCallSize(CallSizeWindow, DCallWidth)");
                        script.AppendLine(this.m_sIndent + "Dim bCustomHeight As Boolean = DCallHeight Is Nothing OrElse SharedLibrary.QnAHelpers.CustomCallSize(CallSizeWindow, DCallHeight)");
                    }
                    // Call sizing collapses to one code: 4 when both width and height are custom,
                    // 2 for width only, 3 for height only, and 1 when neither is custom. Both
                    // checks run before any assignment, so a unit with a custom width and a custom
                    // height gets 4 and never 2.
                    script.AppendLine(this.m_sIndent + "If bCustomWidth And bCustomHeight Then");
                    script.AppendLine(this.m_sIndent + "    " + svPolygon.VariableName + " = " + 4.ToString());
                    script.AppendLine(this.m_sIndent + "ElseIf bCustomWidth Then");
                    script.AppendLine(this.m_sIndent + "    " + svPolygon.VariableName + " = " + 2.ToString());
                    script.AppendLine(this.m_sIndent + "ElseIf bCustomHeight Then");
                    script.AppendLine(this.m_sIndent + "    " + svPolygon.VariableName + " = " + 3.ToString());
                    script.AppendLine(this.m_sIndent + "Else");
                    script.AppendLine(this.m_sIndent + "    " + svPolygon.VariableName + " = " + 1.ToString());
                    script.AppendLine(this.m_sIndent + "End If");
                }
            
                ScriptVariable svGai = this.FindVariable(VAR_GAI);
                ScriptVariable svGaiString = this.FindVariable(VAR_GA_STRING);
                // The grille app is fetched once into a temporary and shared by both variables.
                // The Nothing check keeps both at their defaults when the window has no grille
                // app.
                if (svGai.Used || svGaiString.Used)
                {
                    // generate script to get the window to get the grid app for either the main window or the unit, depending on what object the grilles are defined on
                    if (SubUnitConditionUsesUnitGrilles)
                        script.AppendLine(this.m_sIndent + "Dim oTempGrilleApp as AGrilleApp = oWindow.GetGrilleAppFromThisOrParent()");
                    else
                        script.AppendLine(this.m_sIndent + "Dim oTempGrilleApp as AGrilleApp = oWindow.Grilleapp");

                    // check the temp object for nothing to avoid an exception if it doesn't exists
                    script.AppendLine(this.m_sIndent + "If oTempGrilleApp IsNot Nothing Then");

                    // generate script to initialize the variables from the temp grilleapp returned from the function		
                    if (svGai.Used)
                    {
                        script.AppendLine(this.m_sIndent + "    " + svGai.VariableName + " = oTempGrilleApp.GAI");
                    }

                    if (svGaiString.Used)
                    {
                        script.AppendLine(this.m_sIndent + "    " + svGaiString.VariableName + " = oTempGrilleApp.DisplayName");
                    }

                    // close the if statement
                    script.AppendLine(this.m_sIndent + "End If");
                }

                // generate script to get the grillepattern from its neccessary location
                if (SubUnitConditionUsesUnitGrilles)
                {
                    svGai = this.FindVariable(VAR_GPI);

                    svGaiString = this.FindVariable(VAR_GP_STRING);
                    if (svGai.Used || svGaiString.Used)
                    {
                        // generate script to get the window to get the grid app for either the main window or the unit, depending on what object the grilles are defined on
                        script.AppendLine(this.m_sIndent + "Dim oTempGrillePattern as AGrillePattern = oWindow.GetGrillePatternFromThisOrParent()");

                        // check the temp object for nothing to avoid an exception if it doesn't exists
                        script.AppendLine(this.m_sIndent + "If oTempGrillePattern IsNot Nothing Then");

                        // generate script to initialize the variables from the temp grilleapp returned from the function		
                        if (svGai.Used)
                        {
                            script.AppendLine(this.m_sIndent + "    " + svGai.VariableName + " = oTempGrillePattern.GPI");
                        }

                        if (svGaiString.Used)
                        {
                            script.AppendLine(this.m_sIndent + "    " + svGaiString.VariableName + " = oTempGrillePattern.DisplayName");
                        }

                        // close the if statement
                        script.AppendLine(this.m_sIndent + "End If");
                    }
                }
                else
                {
                    // get the gpi
                    svGai = this.FindVariable(VAR_GPI);
                    svGaiString = this.FindVariable(VAR_GP_STRING);
                    if (svGai.Used)
                    {
                        // generate script to get the window to get the grid pattern for either the main window or the unit, depending on what object the grilles are defined on
                        script.AppendLine(this.m_sIndent + "Dim oTempGrillePattern as AGrillePattern = oWindow.GrillePattern");


                        // check the temp object for nothing to avoid an exception if it doesn't exists
                        script.AppendLine(this.m_sIndent + "If oTempGrillePattern IsNot Nothing Then");
                        script.AppendLine(this.m_sIndent + "    " + svGai.VariableName + " = oTempGrillePattern.GPI");
                        script.AppendLine(this.m_sIndent + "End If");
                    }
                    if (svGaiString.Used)
                    {
                        // Here the display name is read from the window's own grille pattern,
                        // the same object the GPI is read from.
                        script.AppendLine(this.m_sIndent + "If oWindow.GrillePattern IsNot Nothing Then");
                        script.AppendLine(this.m_sIndent + "    " + svGaiString.VariableName + " = oWindow.GrillePattern.DisplayName");
                        script.AppendLine(this.m_sIndent + "End If");
                    }
                }


                // fix for Removable mullions
                svGai = this.FindVariable(VAR_GLASS_LIST);
                if (svGai.Used)
                {
                    string strIsSubUnit;
                    if (SubUnitConditionUsesUnitGrilles)
                    {
                        strIsSubUnit = "oWindow.IsSubUnit";
                    }
                    else
                    {
                        strIsSubUnit = "False";
                    }
                    // The sub-unit flag is passed twice with the same value. It is the literal
                    // False unless sub-unit conditions use unit grilles.
                    script.AppendLine(this.m_sIndent + "oWindow.GetGlassObjects(" + svGai.VariableName + ", " + strIsSubUnit + ", " + strIsSubUnit + ")");
                }
            }

            /// <summary>
            /// The question class and the questionlist class are the same, but the values that need to be pulled
            /// off of it and set on the variables is different
            /// </summary>
            /// <param name="script"></param>
            /// <param name="qlv"></param>
            protected override void CreateBodyInitializeQuestions(StringBuilder script, QuestionListVariable qlv)
            {
                bool doWindowQuestionCheck = true;
                // For glass question groups, the question list comes from the first entry of the
                // glass list rather than from the window's question groups. An empty list leaves
                // the variable unset, so it falls to the Nothing check below. The parent window
                // lookup is also skipped for this case.
                if (qlv.GroupBackendName == "GPQA" && qlv.VariableType == "Glass")
                {
                    ScriptVariable svGlassList = FindVariable(VAR_GLASS_LIST);
                    // The Count check keeps index 0 from being read on an empty glass list.
                    script.AppendLine(this.m_sIndent + "If " + svGlassList.VariableName + ".Count > 0 Then");
                    script.AppendLine(this.m_sIndent + "    " + qlv.VariableName + " = " + svGlassList.VariableName + "(0)");
                    script.AppendLine(this.m_sIndent + "End If");
                    doWindowQuestionCheck = false;
                }
                else
                {
                    script.Append(this.m_sIndent + qlv.VariableName + " = " + ContextVariable.VariableName);
                    script.AppendLine(".QuestionGroups.Item(" + StringInQuotes(qlv.GroupBackendName) + ")");
                }
                script.AppendLine(this.m_sIndent + "If Not " + qlv.VariableName + " Is Nothing Then");

                this.IncreaseIndent();
                this.CreateSetQuestionStatements(script, qlv);
                this.DecreaseIndent();

                script.AppendLine(this.m_sIndent + "End If");

                // find questions that might exist on the parent window - we only define them for unit questions, not subunit questions
                if (doWindowQuestionCheck)
                {
                    // Questions not found on this window are searched on the parent window. This
                    // only happens when a parent exists and only for questions that the rules use.
                    script.AppendLine(this.m_sIndent + "If " + ContextVariable.VariableName + ".ParentWindow IsNot Nothing Then");
                    this.IncreaseIndent();
                    script.AppendLine(this.m_sIndent + "Dim QGTemp as QuestionGroup = Nothing");
                    foreach (QuestionVariable<System.Guid> qv in qlv.Questions)
                    {
                        if (qv.Used || qv.ValueVariable.Used)
                        {
                            // A question is only replaced when it was not already found on this
                            // window, so a value found on the unit wins over one found on the
                            // parent.
                            script.AppendLine(this.m_sIndent + "If " + qv.VariableName + " Is Nothing Then");
                            script.Append(this.m_sIndent + "    " + ContextVariable.VariableName + ".ParentWindow.FindQuestion(" + StringInQuotes(qlv.GroupBackendName));
                            script.AppendLine(", " + StringInQuotes(qv.QuestionBackendName) + ", QGTemp, " + qv.VariableName + ")");
                            script.AppendLine(this.m_sIndent + "End If");
                        }
                    }
                    this.DecreaseIndent();
                    script.AppendLine(this.m_sIndent + "End If");
                }

                // Values are set after the parent lookup so that questions found on the parent
                // window are also picked up.
                this.CreateSetQuestionValueStatements(script, qlv);
            }


            /// <summary>
            /// This method creates additional functions that can be called in the code for the class
            /// </summary>
            /// <param name="script"></param>
            protected override void CreateAdditionalRoutines(StringBuilder script)
            {
                // call base class
                base.CreateAdditionalRoutines(script);

                script.AppendLine();

                // The getters are written after all condition functions. They are only written
                // when some used function needs them.
                bool useGetAllUnitsAndSubunits = false;
                bool useGetAllUnits = false;
                bool useGetUnitAndSubunits = false;
                foreach (MultipleUnitsConditionFunction mucf in MultipleUnitsConditionFunctions)
                {
                    if (mucf.Used)
                    {
                        CreateScriptForMultipleUnitsConditionFunction(script, mucf);
                        script.AppendLine();

                        // The flags are accumulated with OR across all used functions, so each
                        // getter is written once even when several rules share a target.
                        useGetAllUnitsAndSubunits |= (mucf.SourceRule.ConditionTarget == ConditionTargetType.AllUnitsSubUnits);
                        useGetAllUnits |= (mucf.SourceRule.ConditionTarget == ConditionTargetType.AllUnits);
                        useGetUnitAndSubunits |= (mucf.SourceRule.ConditionTarget == ConditionTargetType.UnitAndSubunits);
                    }
                }

                // generate script for full getter functions if they are used
                if (useGetAllUnitsAndSubunits)
                {
                    CreateFunctionGetAllUnitsAndSubunits(script);
                    script.AppendLine();
                }

                if (useGetAllUnits)
                {
                    CreateFunctionGetAllUnits(script);
                    script.AppendLine();
                }

                if (useGetUnitAndSubunits)
                {
                    CreateFunctionGetUnitAndSubunits(script);
                    script.AppendLine();
                }
            }


            /// <summary>
            /// This method generates script for a function call
            /// </summary>
            /// <param name="script"></param>
            /// <param name="mucf"></param>
            private void CreateScriptForMultipleUnitsConditionFunction(StringBuilder script, MultipleUnitsConditionFunction mucf)
            {
                // generate declaration
                script.AppendLine(this.m_sIndent + mucf.RanVariable.GetPropertyDeclaration(true));
                script.AppendLine(this.m_sIndent + mucf.ResultVariable.GetPropertyDeclaration(true));
                script.AppendLine(this.m_sIndent + "Public Function " + mucf.VariableName + "() AS " + mucf.VariableType);

                this.IncreaseIndent();

                // generate out public function
                script.AppendLine(this.m_sIndent + "If Not " + mucf.RanVariable.VariableName + " Then");
                this.IncreaseIndent();
                script.AppendLine(this.m_sIndent + mucf.ResultVariable.VariableName + " = " + mucf.PrivateFunctionName + "()");
                // Ran is set after Result is assigned. If the private function throws, the flag
                // stays unset and the next call retries.
                script.AppendLine(this.m_sIndent + mucf.RanVariable.VariableName + " = True");
                this.DecreaseIndent();
                script.AppendLine(this.m_sIndent + "End If");
                script.AppendLine(this.m_sIndent + "Return " + mucf.ResultVariable.VariableName);

                this.DecreaseIndent();
                script.AppendLine(this.m_sIndent + "End Function");
                
                // ----- private function
                CreatePrivateScriptForMultipleUnitsConditionFunction(script, mucf);
            }


            /// <summary>
            /// This function generates the specific script for the internal function.  This function really just cycles through the different units/subunits to
            /// determine if the script evaluates to true on any of them.
            /// </summary>
            private void CreatePrivateScriptForMultipleUnitsConditionFunction(StringBuilder script, MultipleUnitsConditionFunction mucf)
            {
                // create the function header
                script.AppendLine(this.m_sIndent + "Private Function " + mucf.PrivateFunctionName + "() AS " + mucf.VariableType);

                this.IncreaseIndent();

                // begin by figuring out which type of condition we're invoking
                string strConditionLoopName;
                // Each target maps to a getter function. CreateAdditionalRoutines emits that
                // getter once for each target type that is used.
                switch (mucf.SourceRule.ConditionTarget)
                {
                    case ConditionTargetType.UnitAndSubunits:
                        strConditionLoopName = "GetUnitAndSubunits()";
                        break;
                    case ConditionTargetType.AllUnitsSubUnits:
                        strConditionLoopName = "GetAllUnitsSubunits()";
                        break;
                    case ConditionTargetType.AllUnits:
                        strConditionLoopName = "GetAllUnits()";
                        break;
                    default:
                        // Only the three multiple unit targets have a loop source. Any other
                        // target stops generation with the rule ID in the message.
                        throw new ApplicationException("No source variable could be found while generating script for a rule that is applied across to multiple units. Rule ID = " + mucf.SourceRule.ID.ToString());
                }

                // if we're a negative condition (ie, != or .isNotIn, we'll actually need to evaluate using the opposite of the condition we're using and use the bAllEqual variable to track it
                bool bIsNegativeCondition = IsNegativeCondition(mucf.SourceConditionType);
                if (bIsNegativeCondition)
                {
                    script.AppendLine(this.m_sIndent + "Dim bAllEqual As Boolean = False");
                }

                // generate the loop and call to create the if statement that will evaluate if the condition is true on one or if we need to set bAllEqual to false				
                script.AppendLine(this.m_sIndent + "For Each oW As AWindow in " + strConditionLoopName);
                CreateScriptForWindowsLoopInMultipleUnitsConditionFunction(script, mucf, bIsNegativeCondition);

                // close out the loop
                script.AppendLine(this.m_sIndent + "Next");

                // return final value
                string strReturn = "Return ";
                // For a positive condition, Return True is emitted inside the loop for the first
                // matching window, so reaching this line means no window matched.
                if (bIsNegativeCondition)
                    strReturn += "Not bAllEqual";
                else
                    strReturn += "False";
                script.AppendLine(this.m_sIndent + strReturn);

                // close the function
                this.DecreaseIndent();
                script.AppendLine(this.m_sIndent + "End Function ");
            }


            /// <summary>
            /// This function creates the script necessary to loop through window-level conditions for all the family members of a unit
            /// </summary>
            /// <param name="script"></param>
            /// <param name="mucf"></param>
            /// <param name="isNegativeCondition"></param>
            private void CreateScriptForWindowsLoopInMultipleUnitsConditionFunction(StringBuilder script, MultipleUnitsConditionFunction mucf, bool isNegativeCondition)
            {
                // this loop is started, and also represents one loop for each window.  It is up to functions called within the loop to consider all the different variables
                // This function is designed such that it will be called for each condition based on the set of conditions the filter applies to.
                bool causesRecursion = false;

                // create script for the filter conditions
                bool finalBrackGen = CreateScriptForConditionTargetFilter(script, mucf.SourceRule.ConditionTargetFilterRule, ref causesRecursion);


                // create the actual target script
                if (mucf.SourceScriptVariable != null)
                {
                    // For variables (questions and dimensions) create script for the if statement
                    CreateScriptForWindowLevelConditionTarget(script, mucf.SourceScriptVariable.VariableName, mucf.SourceConditionType, mucf.SourceRule, true, ref causesRecursion);

                    // This completes the If line begun by the window level target. The comparison
                    // itself is written on the same line without a line break.
                    script.AppendLine(" Then");
                    this.IncreaseIndent();

                    // generate script for block to happen if the condition was found on the window for a non-negative condition, or on a window where it was not found for a negative condition
                    script.AppendLine(this.m_sIndent + "Return True ");

                    // end the if statements and close the if we told them to not close
                    this.DecreaseIndent();
                    script.AppendLine(this.m_sIndent + "End If ");
                    // bAllEqual is set after the inner If closes, so it only becomes True for a
                    // window that passed the filter and did not return. Windows skipped by the
                    // filter never change it.
                    if (isNegativeCondition)
                    {
                        script.AppendLine(this.m_sIndent + "bAllEqual = True ");
                    }

                    // This undoes the indent added when the target If was opened.
                    this.DecreaseIndent();
                }
                else if (mucf.SourceRule.Source != null)
                {
                    // Question and dimension targets write their own If. The extra indent here is
                    // undone after the closing End If further down.
                    this.IncreaseIndent();

                    // generate script to evaluate the question
                    if (mucf.SourceQuestionVariable != null)
                    {
                        CreateScriptForQuestionLevelConditionTarget(script, mucf.SourceQuestionVariable, mucf.SourceRule.Source, mucf.SourceConditionType, causesRecursion);
                    }
                    else if (mucf.SourceDimensionVariable != null)
                    {
                        CreateScriptForDimensionLevelConditionTarget(script, mucf.SourceDimensionVariable, mucf.SourceRule.Source, mucf.SourceConditionType, causesRecursion);
                    }
                    else
                    {
                        throw new ApplicationException("No source variable could be found while generating script for a rule that is applied across to multiple units. Rule ID = " + mucf.SourceRule.ID.ToString());
                    }

                    script.AppendLine(this.m_sIndent + "    Return True");
                    script.AppendLine(this.m_sIndent + "End If ");
                    if (isNegativeCondition)
                    {
                        script.AppendLine(this.m_sIndent + "bAllEqual = True ");
                    }
                    this.DecreaseIndent();
                    // This closes an outer If that is expected to be opened by the question or
                    // dimension script above. Its nested End If closes the inner test.
                    script.AppendLine(this.m_sIndent + "End If ");
                    this.DecreaseIndent();
                }


                // close out the if statement created from the condition tag filter if needed
                if (finalBrackGen)
                {
                    // This closes the filter If only when CreateScriptForConditionTargetFilter
                    // reported that it opened one.
                    script.AppendLine(this.m_sIndent + "End If ");
                    this.DecreaseIndent();
                }
            }

            /// <summary>
            /// This function will generate script that will write out a comparison for the filter.  The filtering always operates on window-level items
            /// </summary>
            /// <param name="script"></param>
            /// <param name="filterRule"></param>
            /// <param name="filterCausesRecursion"></param>
            /// <returns></returns>
            private bool CreateScriptForConditionTargetFilter(StringBuilder script, SimpleRule filterRule, ref bool filterCausesRecursion)
            {
                // This returns true only when at least one filter condition was written. In that
                // case an If line is open and the caller must close it with End If. With a null
                // rule or empty filter fields, nothing is written.
                bool isFirstCondition = false;
                if (filterRule != null)
                {
                    // The product type filter is written before the sub-unit name filter. Only the
                    // second call therefore sets the recursion flag, after the product type
                    // comparison has already been written.
                    if (filterRule.ProductType != ProductTypes.NotSpecified)
                    {
                        isFirstCondition = CreateScriptForWindowLevelConditionTarget(script, VAR_PTYPE, ConditionTypes.Equal, filterRule, !isFirstCondition, ref filterCausesRecursion);
                    }
                    // A null or empty sub-unit name adds no filter, so every window of the loop is
                    // tested.
                    if (!string.IsNullOrEmpty(filterRule.SubUnitName))
                    {
                        isFirstCondition = CreateScriptForWindowLevelConditionTarget(script, VAR_SUNAME, ConditionTypes.Equal, filterRule, !isFirstCondition, ref filterCausesRecursion);
                    }
                }
                if (isFirstCondition)
                {
                    script.AppendLine(" Then");
                }

                return isFirstCondition;
            }


            /// <summary>
            /// This function will generate script for the conditions that can be executed on windows (which includes window-level filter conditions as well as 
            /// window-level targets.
            /// </summary>
            private bool CreateScriptForWindowLevelConditionTarget(StringBuilder script, string targetType, ConditionTypes conditionType, SimpleRule windowLevelRule, bool firstCondition, ref bool filterCausesRecursion)
            {
                // The first condition opens the If line and indents one level. Later conditions
                // are appended to the same line after AND_SCRIPT. The caller closes the line with
                // Then and is responsible for the matching DecreaseIndent.
                if (!firstCondition)
                {
                    script.Append(AND_SCRIPT);
                }
                else
                {
                    this.IncreaseIndent();
                    script.Append(this.m_sIndent + "If ");
                }


                // Every supported target returns true directly from inside the switch. Only the
                // targets that cannot be tested on each window in a loop fall through to the
                // exception below, and strComparison gives them a readable name for the message.
                string strComparison = string.Empty;
                switch (targetType)
                {
                    case VAR_SHAPEGROUP_RADIUS:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "SharedLibrary.GetGeneralShape(oW.Shape)", "GeneralShapeTypes.Radius"));
                        return true;
                    case VAR_SHAPEGROUP_POLY:
                        // For a negative condition, the two comparisons are joined with AND so
                        // that the result means neither polygon nor rectangle. For a positive
                        // condition, they are joined with OR. The opening parentheses in the left
                        // and right operands pair up with the closing ones inside the strings.
                        string strPolyGeneratedCode = "(" + GenerateSingleConditionComparisonScript(conditionType, "(SharedLibrary.GetGeneralShape(oW.Shape)", "GeneralShapeTypes.Polygon)") +
                                                            (IsNegativeCondition(conditionType) ? " AND " : " OR ") +
                                                            GenerateSingleConditionComparisonScript(conditionType, "(SharedLibrary.GetGeneralShape(oW.Shape)", "GeneralShapeTypes.Rectangle)") + ")";
                        script.Append(strPolyGeneratedCode);
                        return true;
                    case VAR_SHAPEGROUP_NONRECT:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "SharedLibrary.GetGeneralShape(oW.Shape)", "GeneralShapeTypes.Polygon"));
                        return true;
                    case VAR_SHAPETYPE_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "SharedLibrary.GetGeneralShape(oW.Shape).ToString()", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_PTYPE:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.ProductType", "ProductTypes." + windowLevelRule.ProductType.ToString()));
                        return true;
                    case VAR_PTYPE_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.ProductType.ToString()", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_BASEPTYPE:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.BaseProductType", "ProductTypes." + windowLevelRule.BaseProductType.ToString()));
                        return true;
                    case VAR_BASEPTYPE_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.BaseProductType.ToString()", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_SHAPE:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.Shape", "WindowTypes." + windowLevelRule.Shape.ToString()));
                        return true;
                    case VAR_SHAPE_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.Shape.ToString()", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_SERIES:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.SeriesID", windowLevelRule.SeriesID.ToString()));
                        return true;
                    case VAR_SERIES_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.SeriesName", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_PCONF:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.ProductConfiguration", "ProductConfigurations." + windowLevelRule.ProductConfiguration.ToString()));
                        return true;
                    case VAR_PRODUCTCONFIGURATION_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.ProductConfiguration.ToString()", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_WINLOC:
                        // if reading from a unit grille location, we have to grab it directly - the variable is not set on the unit because we want to use the main window's value
                        if (this.SubUnitConditionUsesUnitGrilles && filterCausesRecursion)
                            script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.GetMainWindow().WindowLocation", "StandardWindowLocations." + windowLevelRule.WindowLocation.ToString()));
                        else
                            script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.WindowLocation", "StandardWindowLocations." + windowLevelRule.WindowLocation.ToString()));
                        return true;
                    case VAR_SUTYPE:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.SubUnitType", "SubUnitTypes." + windowLevelRule.SubUnitType.ToString()));
                        return true;
                    case VAR_SUTYPE_STRING:
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.SubUnitType.ToString()", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_SUNAME:
                        // The rule's sub-unit name is used when it is set. Otherwise the search
                        // string is used, so the same case can serve both as a filter and as a
                        // target.
                        script.Append(GenerateSingleConditionComparisonScript(conditionType, "oW.SubUnitName", StringInQuotes(windowLevelRule.SubUnitName != null ? windowLevelRule.SubUnitName : windowLevelRule.RuleConditionSearchString)));
                        // A sub-unit name filter sets this flag. Later grille and location
                        // conditions in the same rule then read from the parent or main window
                        // instead of from the loop window. This means the order of the conditions
                        // matters.
                        filterCausesRecursion = true;
                        return true;
                    case VAR_GAI:
                        string strWindow;
                        // The grille app is read from the parent only when sub-unit conditions use
                        // unit grilles and a sub-unit name filter came earlier. Otherwise it is
                        // read from the loop window itself.
                        if (this.SubUnitConditionUsesUnitGrilles && filterCausesRecursion)
                            strWindow = "oW.GetGrilleAppFromThisOrParent()";
                        else
                            strWindow = "oW.Grilleapp";
                        // The Nothing check is joined with AndAlso, so a window without a grille
                        // app fails the comparison and does not throw.
                        script.Append(strWindow + " IsNot Nothing AndAlso " + GenerateSingleConditionComparisonScript(conditionType, strWindow + ".GAI", windowLevelRule.Source.AnswerValue));
                        return true;
                    case VAR_GA_STRING:
                        if (this.SubUnitConditionUsesUnitGrilles && filterCausesRecursion)
                            strWindow = "oW.GetGrilleAppFromThisOrParent()";
                        else
                            strWindow = "oW.Grilleapp";
                        script.Append(strWindow + " IsNot Nothing AndAlso " + GenerateSingleConditionComparisonScript(conditionType, strWindow + ".DisplayName", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;
                    case VAR_GPI:
                        // The same check is used as in the grille app and pattern string branches.
                        if (this.SubUnitConditionUsesUnitGrilles && filterCausesRecursion)
                            strWindow = "oW.GetGrillePatternFromThisOrParent()";
                        else
                            strWindow = "oW.Grillepattern";
                        script.Append(strWindow + " IsNot Nothing AndAlso " + GenerateSingleConditionComparisonScript(conditionType, strWindow + ".GPI", windowLevelRule.Source.AnswerValue));
                        return true;
                    case VAR_GP_STRING:
                        if (this.SubUnitConditionUsesUnitGrilles && filterCausesRecursion)
                            strWindow = "oW.GetGrillePatternFromThisOrParent()";
                        else
                            strWindow = "oW.Grillepattern";
                        script.Append(strWindow + " IsNot Nothing AndAlso " + GenerateSingleConditionComparisonScript(conditionType, strWindow + ".DisplayName", StringInQuotes(windowLevelRule.RuleConditionSearchString)));
                        return true;

                    // window set
                    case VAR_WSBASEPTYPE:
                        strComparison = "windowset base product type";
                        break;
                    case VAR_WSBASEPTYPE_STRING:
                        strComparison = "windowset base product type search";
                        break;
                    case VAR_WSPTYPE:
                        strComparison = "windowset product type";
                        break;
                    case VAR_WSPTYPE_STRING:
                        strComparison = "windowset product type search";
                        break;
                    case VAR_WSSHAPE:
                        strComparison = "windowset shape";
                        break;
                    case VAR_WSSHAPE_STRING:
                        strComparison = "windowset shape search";
                        break;
                    case VAR_WS_SHAPEGROUP_RADIUS:
                    case VAR_WS_SHAPEGROUP_POLY:
                    case VAR_WS_SHAPEGROUP_NONRECT:
                        strComparison = "windowset shape group";
                        break;
                    case VAR_WSSHAPETYPE_STRING:
                        strComparison = "windowset shape group search";
                        break;
                    case VAR_WSSERIES: 
                        strComparison = "windowset series";
                        break;
                    case VAR_WSSERIES_STRING: 
                        strComparison = "windowset series search";
                        break;
                    case VAR_WSPCONF:
                        strComparison = "windowset product configuration";
                        break;
                    case VAR_WSPRODUCTCONFIGURATION_STRING:
                        strComparison = "windowset product configuration search";
                        break;

                    // window group
                    case VAR_MULLOPTION:
                        strComparison = "mull option";
                        break;
                    case VAR_MULLORIENTATION: 
                        strComparison = "mull orientation";
                        break;
                    case VAR_MULLTYPE:
                        strComparison = "mull type";
                        break;
                    case VAR_WRAPWIDTH:
                        strComparison = "wrapping width";
                        break;
                    case VAR_WRAPHEIGHT:
                        strComparison = "wrapping height";
                        break;
                    case VAR_WGWIDTH:
                        strComparison = "windowgroup width";
                        break;
                    case VAR_WGHEIGHT:
                        strComparison = "windowgroup height";
                        break;
                    case VAR_CSIZING:
                        strComparison = "custom sizing";
                        break;
                }
                // This is reached for window set, window group and custom sizing targets, and for
                // any name that is not handled above. In the last case the raw target name appears
                // in the message.
                throw new ApplicationException("Multiple unit conditions do not support " + (strComparison != string.Empty ? strComparison : targetType) + ") conditions. Rule ID = " + windowLevelRule.ID.ToString());
            }
            #endregion Script creation methods
        }

 

    }
}
