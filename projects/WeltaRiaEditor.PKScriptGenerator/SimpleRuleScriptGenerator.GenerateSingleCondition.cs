/*
 * Builds the text of one Visual Basic condition statement for a simple rule by testing, in a fixed
 * order, each property the rule sets. Each set property appends an AND_SCRIPT-prefixed clause to a
 * shared StringBuilder. The clause either compares a script variable, found in one of the
 * generator's variable containers and flagged as used, or calls a multiple-units condition
 * function when the rule does not target a single window. The rule's source question, dimension,
 * mull or grille value then adds a comparison with its answer, and custom conditions and
 * calculations are generated afterwards. Everything is joined into one assignment to tmpCondition,
 * and several clauses depend on the standard PK version passed in and throw when it is too low.
 */
using System;
using System.Text;
using System.Globalization;

using ZALDETIA.Versioning;

namespace WeltaRiaEditor.PKScriptGenerator
{

    /// <summary>
    /// Convert simple rule into script
    /// </summary>
    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// Returns the statement for one rule. When AndEqual is true the result continues an
        /// earlier rule: the clauses are ANDed onto the existing tmpCondition, and a rule with no
        /// conditions at all returns an empty string, so tmpCondition keeps its earlier value.
        /// ApplyRuleVariableOverride only affects window-targeted source questions, whose value is
        /// then wrapped in a CSRuleVariableValue call. oStandardPKVersion decides whether the
        /// discount, promotion, action code and custom calculation parts are emitted, skipped or
        /// rejected with an exception.
        /// </summary>
        private string GenerateSingleCondition(SimpleRule rule, bool AndEqual, bool ApplyRuleVariableOverride, Version oStandardPKVersion)
        {
            // sv and variableContainer are shared by all blocks below, but every block that reads
            // them assigns them first, so no lookup result carries from one property to the next.
            ScriptVariable sv = null;
            VariableContainerClass variableContainer;
            // Holds the comparison operator of the block being generated; each block loads it from
            // the matching field of rule.ConditionTypes before passing it on.
            ConditionTypes conditionType = default(ConditionTypes);
            StringBuilder script = new StringBuilder();
            // Product and Question stay empty unless ApplyRuleVariableOverride applies to a
            // window-targeted source question, where they become the quoted group and question
            // backend names.
            string Product = string.Empty;
            string Question = string.Empty;

            // The final step cuts exactly AND_SCRIPT.Length characters from the start of the
            // buffer. Anything written here must therefore begin with AND_SCRIPT whenever it
            // writes at all, just like every clause appended below.
            GenerateSingleExtraCondition(script, rule);

            // ProductTypes.None means the rule does not filter on product type. The same layout
            // repeats for base product type, shape, series and product configuration: a
            // TemplateForWindowSet value of true picks the window-set container and its variable,
            // while false or null picks the unit/subunit container.
            if (rule.ProductType != ProductTypes.None)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.ProductTypeCondition;
                if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                {
                    variableContainer = m_WindowSetVariables;
                    sv = variableContainer.FindVariable(VAR_WSPTYPE);
                }
                else
                {
                    variableContainer = m_UnitOrSubunitVariables;
                    sv = variableContainer.FindVariable(VAR_PTYPE);
                }
                // For any target other than a single window, the comparison is moved into a
                // generated function that is found or created for this container, rule, variable
                // and operator. Only the call, the function's full name followed by "()", goes
                // into the condition.
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    // Window target: the variable is compared directly with the enum member. For
                    // example, a product type member named X gives "<variable> <operator>
                    // ProductTypes.X", where the operator text comes from
                    // GetConditionTypeCharacter.
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " ProductTypes." + rule.ProductType.ToString());
                }

            }
            // Same lookup as product type, but uses the base product type variables and the
            // BaseProductTypeCondition operator; the literal is still written as a ProductTypes
            // member.
            if (rule.BaseProductType != ProductTypes.None)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.BaseProductTypeCondition;
                if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                {
                    variableContainer = m_WindowSetVariables;
                    sv = variableContainer.FindVariable(VAR_WSBASEPTYPE);
                }
                else
                {
                    variableContainer = m_UnitOrSubunitVariables;
                    sv = variableContainer.FindVariable(VAR_BASEPTYPE);
                }
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " ProductTypes." + rule.BaseProductType.ToString());
                }
            }
            // WindowTypes.NotSet marks an unset shape. The literal is emitted as a WindowTypes
            // member name.
            if (rule.Shape != WindowTypes.NotSet)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.ShapeCondition;
                if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                {
                    variableContainer = m_WindowSetVariables;
                    sv = variableContainer.FindVariable(VAR_WSSHAPE);
                }
                else
                {
                    variableContainer = m_UnitOrSubunitVariables;
                    sv = variableContainer.FindVariable(VAR_SHAPE);
                }
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " WindowTypes." + rule.Shape.ToString());
                }
            }
            // A SeriesID of zero means unset. Any other value, negative ones included, is emitted
            // as a plain numeric literal rather than an enum member.
            if (rule.SeriesID != 0)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.SeriesCondition;
                if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                {
                    variableContainer = m_WindowSetVariables;
                    sv = variableContainer.FindVariable(VAR_WSSERIES);
                }
                else
                {
                    variableContainer = m_UnitOrSubunitVariables;
                    sv = variableContainer.FindVariable(VAR_SERIES);
                }
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " " + rule.SeriesID.ToString());
                }
            }
            // SimpleRule.PCONF_NULL is the unset marker for product configuration. Set values are
            // emitted as ProductConfigurations members.
            if (rule.ProductConfiguration != SimpleRule.PCONF_NULL)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.ProductConfigurationCondition;
                if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                {
                    variableContainer = m_WindowSetVariables;
                    sv = variableContainer.FindVariable(VAR_WSPCONF);
                }
                else
                {
                    variableContainer = m_UnitOrSubunitVariables;
                    sv = variableContainer.FindVariable(VAR_PCONF);
                }
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " ProductConfigurations." + rule.ProductConfiguration.ToString());
                }
            }

            // Window location has no window-set variant: it always reads from the unit/subunit
            // container, whatever TemplateForWindowSet holds.
            if (rule.WindowLocation != StandardWindowLocations.NotSpecified)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.WindowLocationCondition;
                variableContainer = m_UnitOrSubunitVariables;
                sv = variableContainer.FindVariable(VAR_WINLOC);
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " StandardWindowLocations." + rule.WindowLocation.ToString());
                }
            }

            // Custom sizing is always a direct comparison, even for multiple-unit targets, and the
            // enum is written as its integer value. For example, a member whose value is 2 gives
            // "<variable> <operator> 2".
            if (rule.CustomSizing != CustomSizings.Undefined)
            {
                conditionType = rule.ConditionTypes.CustomSizingCondition;
                variableContainer = m_UnitOrSubunitVariables;
                sv = variableContainer.FindVariable(VAR_CSIZING);
                sv.Used = true;
                script.Append(AND_SCRIPT);
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " " + ((int)rule.CustomSizing).ToString());
            }

            // SimpleRule.SUTYPE_NULL is the unset marker. Sub-unit type, like sub-unit name below,
            // always uses the unit/subunit container.
            if (rule.SubUnitType != SimpleRule.SUTYPE_NULL)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.SubUnitTypeCondition;
                variableContainer = m_UnitOrSubunitVariables;
                sv = variableContainer.FindVariable(VAR_SUTYPE);
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " SubUnitTypes." + rule.SubUnitType.ToString());
                }
            }

            // Only null means unset here. Any other name is written as a string literal by
            // StringInQuotes.
            if (rule.SubUnitName != null)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.SubUnitNameCondition;
                variableContainer = m_UnitOrSubunitVariables;
                sv = variableContainer.FindVariable(VAR_SUNAME);
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    sv.Used = true;
                    script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(conditionType) + " " + StringInQuotes(rule.SubUnitName));
                }
            }

            // int.MinValue is the unset marker, so any other row number, including zero or a
            // negative one, produces a clause.
            if (rule.LookRow > int.MinValue)
            {
                conditionType = rule.ConditionTypes.LookRowCondition;
                script.Append(AND_SCRIPT);
                // The clause calls wsProps and oWindow by their literal names instead of through a
                // variable object, so the window-set container is flagged directly rather than
                // through sv.
                this.m_WindowSetVariables.IsUsedForLookRow = true;
                m_WindowSetVariables.Used = true;
                script.Append("wsProps.GetLookRowForWindow(wsProps.windowSet, oWindow) " + GetConditionTypeCharacter(conditionType) + " " + rule.LookRow);
            }

            // DateTime.MinValue means unset. The invariant "d" format always writes
            // month/day/year, and the # delimiters make it a Visual Basic date literal, so the
            // output does not depend on the culture of the machine running the generator.
            if (rule.QuoteEffectiveDate != DateTime.MinValue)
            {
                script.Append(AND_SCRIPT);
                script.Append("Me.DataAccess.EffectiveOrCurrentDate " + GetConditionTypeCharacter(rule.ConditionTypes.QuoteEffectiveDateCondition) + " #" + rule.QuoteEffectiveDate.ToString("d", CultureInfo.InvariantCulture) + "#");
            }

            // Zero is a valid group ID; only negative values skip the clause. NotEqual puts "Not"
            // before the call, and any other operator gives the plain call.
            if (rule.ProductGroupID >= 0)
            {
                script.Append(AND_SCRIPT);
                if (rule.ConditionTypes.ProductGroupCondition == ConditionTypes.NotEqual)
                    script.Append("Not ");
                script.Append("Me.DataAccess.ProductGroupApplies(" + rule.ProductGroupID.ToString() + ")");
            }

            // Adds two clauses: a guard that clientInfo exists, then the IsClient call. "Not" is
            // applied only to the call, so a NotEqual rule still requires client information to be
            // present before it can match.
            ClientInfoForRule client = rule.Client;
            if (client != null)
            {
                script.Append(AND_SCRIPT);
                script.Append("Me.clientInfo IsNot Nothing");
                // The client ID is written as text and rebuilt at run time with New System.Guid. A
                // null integration ID becomes the literal Nothing, and any other value becomes a
                // quoted string.
                string sGuid = "New System.Guid(" + StringInQuotes(client.ID.ToString()) + ")";
                string integrationValue = client.IntegrationID == null ? "Nothing" : StringInQuotes(client.IntegrationID);
                string integrationValue2 = client.IntegrationID2 == null ? "Nothing" : StringInQuotes(client.IntegrationID2);
                script.Append(AND_SCRIPT);

                if (rule.ConditionTypes.ClientCondition == ConditionTypes.NotEqual)
                    script.Append("Not ");
                script.Append("Me.clientInfo.IsClient(" + sGuid + ", " + integrationValue + ", " + integrationValue2 + ")");
            }

            // Whitespace-only or null names mean unset. Below version 1035.0.0.0 the rule is
            // rejected with an exception rather than having the clause left out. The second
            // argument of DoesDiscountExist is false here and true for promotions below.
            if (!string.IsNullOrWhiteSpace(rule.DiscountForCondition))
            {
                if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1035.0.0.0")))
                {
                    script.Append(AND_SCRIPT);
                    if (rule.ConditionTypes.DiscountCondition == ConditionTypes.NotEqual)
                        script.Append("Not ");
                    script.Append("DoesDiscountExist(" + StringInQuotes(rule.DiscountForCondition) + ",false)");
                }
                else
                {
                    throw new NotImplementedException("Discount lookups are only available in standard PK version 1035 and greater.");
                }
            }
            // Same handling as the discount clause, but uses the promotion name, the
            // PromotionCondition operator and passes true as the second argument.
            if (!string.IsNullOrWhiteSpace(rule.PromotionDiscountForCondition))
            {
                if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1035.0.0.0")))
                {
                    script.Append(AND_SCRIPT);
                    if (rule.ConditionTypes.PromotionCondition == ConditionTypes.NotEqual)
                        script.Append("Not ");
                    script.Append("DoesDiscountExist(" + StringInQuotes(rule.PromotionDiscountForCondition) + ",true)");
                }
                else
                {
                    throw new NotImplementedException("Promotion discount lookups are only available in standard PK version 1035 and greater.");
                }
            }
            // Only positive drawing IDs produce a clause. NotEqual prefixes "Not" to the
            // comparison text.
            if (rule.DetailDrawingID > 0)
            {
                script.Append(AND_SCRIPT);
                if (rule.ConditionTypes.DetailDrawingCondition == ConditionTypes.NotEqual)
                    script.Append("Not ");
                script.Append("DetailDrawingID = " + rule.DetailDrawingID.ToString());
            }

            // Same two-clause layout as the client check, but the guard also requires a Groupings
            // collection, and the second clause tests membership instead of calling IsClient.
            ClientInfoForRule grouping = rule.ClientGrouping;
            if (grouping != null)
            {
                script.Append(AND_SCRIPT);
                script.Append("Me.clientInfo IsNot Nothing AndAlso Me.clientInfo.Groupings IsNot Nothing");
                string sGuid = "New System.Guid(" + StringInQuotes(grouping.ID.ToString()) + ")";
                string integrationValue = grouping.IntegrationID == null ? "Nothing" : StringInQuotes(grouping.IntegrationID);
                string integrationValue2 = grouping.IntegrationID2 == null ? "Nothing" : StringInQuotes(grouping.IntegrationID2);

                script.Append(AND_SCRIPT);

                if (rule.ConditionTypes.ClientGroupingTypeCondition == ConditionTypes.NotEqual)
                    script.Append("Not ");

                script.Append("Me.clientInfo.Groupings.Contains(" + sGuid + ", " + integrationValue + ", " + integrationValue2 + ")");
            }

            // Only positive grouping IDs produce a clause. The ID is appended as a number and
            // closed with ')' through chained Append calls.
            if (rule.PKClientGroupingID > 0)
            {
                script.Append(AND_SCRIPT);

                if (rule.ConditionTypes.PKClientGroupingCondition == ConditionTypes.NotEqual)
                    script.Append("Not ");

                script.Append("Me.DataAccess.IsClientInPKClientGrouping(").Append(rule.PKClientGroupingID).Append(')');
            }

            // ConfiguratorContext is nullable. ToString on a set value gives the enum member name,
            // which is appended after the qualifying enum type prefix written into the literal.
            if (rule.ConfiguratorContext.HasValue)
            {
                sv = m_WindowGroupVariables.FindVariable(VAR_CONFIGURATORCONTEXT);
                sv.Used = true;
                script.Append(AND_SCRIPT);
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.ConfiguratorContextCondition) + " TormeVex.WebConfiguratorContext." + rule.ConfiguratorContext.ToString());
            }

            // At run time this compares the name of the parent of the current thread culture with
            // the rule's text, which is placed between quotes exactly as stored.
            if(rule.ParentCulture  != null)
            {
                script.Append(AND_SCRIPT);
                script.Append("System.Threading.Thread.CurrentThread.CurrentCulture.Parent.Name = \"" + rule.ParentCulture +"\"");
            }

            // Below version 1034.0.0.0 an action code is left out without error, unlike the
            // discount and promotion clauses. Both the window and window-set containers are
            // flagged because their context variables are passed to the checker.
            if(rule.ActionCode != null && ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1034.0.0.0")))
            {
                m_WindowSetVariables.Used = true;
                m_WindowVariables.Used = true;

                string windowContext = m_WindowVariables.ContextVariable.FullVariableName;
                string windowSetContext = m_WindowSetVariables.ContextVariable.FullVariableName;

                script.Append(AND_SCRIPT);
                script.Append(string.Format("ActionCodeChecker.IsActionCodeActive(\"{0}\", {1}, {2})", rule.ActionCode, windowContext, windowSetContext));
            }

            // Maps the shape group to the name of a boolean variable, choosing the window-set
            // variant when TemplateForWindowSet is true. Any other ShapeGroups value leaves the
            // name empty, and then no clause is added.
            string shapeGroup = string.Empty;
            switch (rule.ShapeGroup)
            {
                case ShapeGroups.Radius:
                    if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                        shapeGroup = VAR_WS_SHAPEGROUP_RADIUS;
                    else
                        shapeGroup = VAR_SHAPEGROUP_RADIUS;
                    break;
                case ShapeGroups.Polygon:
                    if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                        shapeGroup = VAR_WS_SHAPEGROUP_POLY;
                    else
                        shapeGroup = VAR_SHAPEGROUP_POLY;
                    break;
                case ShapeGroups.NonRectangular:
                    if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                        shapeGroup = VAR_WS_SHAPEGROUP_NONRECT;
                    else
                        shapeGroup = VAR_SHAPEGROUP_NONRECT;
                    break;
            }

            // Runs only when the switch above chose a variable name.
            if (string.IsNullOrEmpty(shapeGroup) == false)
            {
                script.Append(AND_SCRIPT);
                conditionType = rule.ConditionTypes.ShapeGroupCondition;

                if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                    variableContainer = m_WindowSetVariables;
                else
                    variableContainer = m_UnitOrSubunitVariables;

                sv = variableContainer.FindVariable(shapeGroup);
                if (rule.ConditionTarget != ConditionTargetType.Window)
                    script.Append(FindOrCreateMultipleUnitsConditionFunction(variableContainer, rule, sv, conditionType).FullVariableName + "()");
                else
                {
                    // The shape-group variable is a boolean test, so NotEqual becomes a "Not"
                    // prefix instead of an operator. Any other operator emits the bare variable
                    // name.
                    sv.Used = true;
                    if (conditionType == ConditionTypes.NotEqual)
                        script.Append("Not ");
                    script.Append(sv.FullVariableName);
                }
            }

            // Mull, wrap and window-group values are nullable. When set, each is always a direct
            // comparison against its own container, with no TemplateForWindowSet or
            // ConditionTarget branch, and numbers are written through FloatConstant.
            if (rule.MullLength != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_MullVariables.FindVariable(VAR_MULLLENGTH);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.MullLengthCondition) + " " + FloatConstant(rule.MullLength.Value));
            }

            if (rule.MullThickness != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_MullVariables.FindVariable(VAR_MULLTHICKNESS);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.MullThicknessCondition) + " " + FloatConstant(rule.MullThickness.Value));
            }

            // The mull option is compared as a quoted string. Orientation and type below are
            // written as MullOrientations and MullTypes enum members.
            if (rule.MullOption != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_MullVariables.FindVariable(VAR_MULLOPTION);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.MullOptionCondition) + " " + StringInQuotes(rule.MullOption));
            }

            if (rule.MullOrientation != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_MullVariables.FindVariable(VAR_MULLORIENTATION);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.MullOrientationCondition) + " MullOrientations." + rule.MullOrientation.ToString());
            }

            if (rule.MullType != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_MullVariables.FindVariable(VAR_MULLTYPE);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.MullTypeCondition) + " MullTypes." + rule.MullType.ToString());
            }

            // Wrap width and height use the wrap container and their own operators from
            // rule.ConditionTypes.
            if (rule.WrappingWidth != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_WrapVariables.FindVariable(VAR_WRAPWIDTH);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.WrappingWidthCondition) + " " + FloatConstant(rule.WrappingWidth.Value));
            }

            if (rule.WrappingHeight != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_WrapVariables.FindVariable(VAR_WRAPHEIGHT);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.WrappingHeightCondition) + " " + FloatConstant(rule.WrappingHeight.Value));
            }

            // Window group width and height read from the window group container, which also holds
            // the configurator context variable.
            if (rule.WindowGroupWidth != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_WindowGroupVariables.FindVariable(VAR_WGWIDTH);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.WindowGroupWidthCondition) + " " + FloatConstant(rule.WindowGroupWidth.Value));
            }

            if (rule.WindowGroupHeight != null)
            {
                script.Append(AND_SCRIPT);
                sv = m_WindowGroupVariables.FindVariable(VAR_WGHEIGHT);
                sv.Used = true;
                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.WindowGroupHeightCondition) + " " + FloatConstant(rule.WindowGroupHeight.Value));
            }

            // The guard for a missing UserObject comes before Manufacturer is read. The chosen
            // operator then compares the flag with True.
            if (rule.CheckManufacturerUser == true)
            {
                script.Append(AND_SCRIPT);
                script.Append("Not Me.UserObject Is Nothing AndAlso Me.UserObject.Manufacturer " + GetConditionTypeCharacter(rule.ConditionTypes.CheckManufacturerUserCondition) + " True");
            }

            // Search types add a clause built from the string form of a property. Each case passes
            // the container, the variable name, the props name (VAR_PROPS_WS or VAR_PROPS_WIN) and
            // the operator of the matching property condition to
            // GenerateSingleConditionForSearchType, which writes into the same buffer.
            if (rule.RuleConditionSearchType != RuleConditionSearchType.None)
            {
                switch (rule.RuleConditionSearchType)
                {
                    case RuleConditionSearchType.Series:
                        {
                            if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                                this.GenerateSingleConditionForSearchType(script, rule, m_WindowSetVariables, VAR_WSSERIES_STRING, VAR_PROPS_WS, rule.ConditionTypes.SeriesCondition);
                            else
                                this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_SERIES_STRING, VAR_PROPS_WIN, rule.ConditionTypes.SeriesCondition);
                        }
                        break;
                    case RuleConditionSearchType.ProductType:
                        {
                            if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                                this.GenerateSingleConditionForSearchType(script, rule, m_WindowSetVariables, VAR_WSPTYPE_STRING, VAR_PROPS_WS, rule.ConditionTypes.ProductTypeCondition);
                            else
                                this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_PTYPE_STRING, VAR_PROPS_WIN, rule.ConditionTypes.ProductTypeCondition);
                        }
                        break;
                    case RuleConditionSearchType.Shape:
                        {
                            if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                                this.GenerateSingleConditionForSearchType(script, rule, m_WindowSetVariables, VAR_WSSHAPE_STRING, VAR_PROPS_WS, rule.ConditionTypes.ShapeCondition);
                            else
                                this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_SHAPE_STRING, VAR_PROPS_WIN, rule.ConditionTypes.ShapeCondition);
                        }
                        break;
                    case RuleConditionSearchType.ShapeGroup:
                        {
                            if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                                this.GenerateSingleConditionForSearchType(script, rule, m_WindowSetVariables, VAR_WSSHAPETYPE_STRING, VAR_PROPS_WS, rule.ConditionTypes.ShapeGroupCondition);
                            else
                                this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_SHAPETYPE_STRING, VAR_PROPS_WIN, rule.ConditionTypes.ShapeGroupCondition);
                        }
                        break;
                    case RuleConditionSearchType.ProductConfiguration:
                        {
                            if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                                this.GenerateSingleConditionForSearchType(script, rule, m_WindowSetVariables, VAR_WSPRODUCTCONFIGURATION_STRING, VAR_PROPS_WS, rule.ConditionTypes.ProductConfigurationCondition);
                            else
                                this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_PRODUCTCONFIGURATION_STRING, VAR_PROPS_WIN, rule.ConditionTypes.ProductConfigurationCondition);
                        }
                        break;
                    case RuleConditionSearchType.BaseProductType:
                        {
                            if (rule.TemplateForWindowSet.HasValue == true && rule.TemplateForWindowSet.Value == true)
                                this.GenerateSingleConditionForSearchType(script, rule, m_WindowSetVariables, VAR_WSBASEPTYPE_STRING, VAR_PROPS_WS, rule.ConditionTypes.BaseProductTypeCondition);
                            else
                                this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_BASEPTYPE_STRING, VAR_PROPS_WIN, rule.ConditionTypes.BaseProductTypeCondition);
                        }
                        break;
                    // The sub-unit and grille cases always use the unit/subunit container with
                    // VAR_PROPS_WIN. Both grille cases take their operator from
                    // SourceQuestionCondition.
                    case RuleConditionSearchType.SubUnitType:
                        {
                            this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_SUTYPE_STRING, VAR_PROPS_WIN, rule.ConditionTypes.SubUnitTypeCondition);
                        }
                        break;
                    case RuleConditionSearchType.SubUnitName:
                        {
                            this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_SUNAME, VAR_PROPS_WIN, rule.ConditionTypes.SubUnitNameCondition);
                        }
                        break;
                    case RuleConditionSearchType.GrilleApp:
                        {
                            this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_GA_STRING, VAR_PROPS_WIN, rule.ConditionTypes.SourceQuestionCondition);
                        }
                        break;
                    case RuleConditionSearchType.GrillePattern:
                        {
                            this.GenerateSingleConditionForSearchType(script, rule, m_UnitOrSubunitVariables, VAR_GP_STRING, VAR_PROPS_WIN, rule.ConditionTypes.SourceQuestionCondition);
                        }
                        break;
                }
            }

            // AND_SCRIPT is appended before the type is examined, so each supported source type
            // must append an operand. Unsupported types throw NotImplementedException.
            if (rule.Source != null)
            {
                script.Append(AND_SCRIPT);
                switch (rule.Source.Type)
                {
                    case SimpleRuleQuestionTypes.WindowQuestion:
                    case SimpleRuleQuestionTypes.WrappingQuestion:
                    case SimpleRuleQuestionTypes.GrilleAppQuestion:
                    case SimpleRuleQuestionTypes.Complete_Window_Glass_Name:
                    case SimpleRuleQuestionTypes.WindowSetQuestion:
                        // Question-type sources first resolve the question list, then the question
                        // within it, creating either if needed, before the comparison is built
                        // from the question's value variable.
                        QuestionListVariable qlv = FindOrCreateQuestionList(rule.Source);
                        QuestionVariable<Guid> qv = FindOrCreateQuestion(rule.Source, qlv, false, false);
                        QuestionValueVariable qvv = null;
                        if (qv != null)
                            qvv = qv.ValueVariable;
                        // Multiple-unit targets hand the whole comparison to a condition function
                        // built from the source and question, leaving only its call in the
                        // condition.
                        if (rule.ConditionTarget != ConditionTargetType.Window)
                        {
                            MultipleUnitsConditionFunction cf = this.FindOrCreateMultipleUnitsConditionFunction(rule, rule.Source, qv);
                            script.Append(cf.FullVariableName + "()");
                        }
                        else
                        {
                            qv.Used = true;
                            qvv.Used = true;
                            // By default the comparison reads the question's value variable
                            // directly. The override below replaces it with a wrapped expression.
                            string valueString = qvv.FullVariableName;
                            if (ApplyRuleVariableOverride)
                            {
                                // Glass questions are passed with an empty product name. All
                                // other source types pass the question list's backend group name.
                                Product = StringInQuotes(rule.Source.Type == SimpleRuleQuestionTypes.Complete_Window_Glass_Name ? string.Empty : qlv.GroupBackendName);
                                Question = StringInQuotes(qv.QuestionBackendName);
                                // For example, a value variable named V in group G with question Q
                                // gives CSRuleVariableValue(oRule, new RuleVariable("V",
                                // RuleVariableTypes.Question, <full name of V>,
                                // RuleSections.Condition, "G", "Q")), using the quoting that
                                // StringInQuotes produces.
                                valueString = "CSRuleVariableValue(oRule, new RuleVariable(\"" + qvv.VariableName + "\", RuleVariableTypes.Question, " + qvv.FullVariableName + ", RuleSections.Condition, " + Product + ", " + Question + "))";
                            }
                            // CustomFunction and CustomScript skip the "value operator" prefix
                            // because GetLikeNotLikeCondition writes the whole expression from
                            // valueString and RuleConditionSearchString. Its first argument is
                            // true for CustomFunction and false for CustomScript.
                            if (rule.ConditionTypes.SourceQuestionCondition != ConditionTypes.CustomFunction && rule.ConditionTypes.SourceQuestionCondition != ConditionTypes.CustomScript)
                                script.Append(valueString + " " + GetConditionTypeCharacter(rule.ConditionTypes.SourceQuestionCondition) + " ");

                            switch (rule.Source.QuestionConditionType)
                            {
                                case QuestionConditionTypes.FreeNumericAnswer:
                                    // A numeric answer must be present; a null or zero-length
                                    // value throws with the question name and rule ID.
                                    if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                                        throw new ApplicationException("The source answer is missing for a rule where the source question is " + rule.Source.QuestionName + ". Rule ID = " + rule.ID.ToString());
                                    float fAnswerValue = 0F;
                                    // Parsing tries the current culture first and falls back to
                                    // the invariant culture. For example, under a culture that
                                    // uses a comma as the decimal separator, "1.5" fails the first
                                    // attempt, because NumberStyles.Float does not allow thousands
                                    // separators, and the invariant parse then gives 1.5.
                                    if (float.TryParse(rule.Source.AnswerValue, NumberStyles.Float, CultureInfo.CurrentCulture, out fAnswerValue) == false)
                                    {
                                        try
                                        {
                                            fAnswerValue = float.Parse(rule.Source.AnswerValue, CultureInfo.InvariantCulture);
                                        }
                                        catch
                                        {
                                            throw new ApplicationException("The source answer " + rule.Source.AnswerValue + " is not a valid answer for FreeNumeric question " + rule.Source.QuestionName + ". Rule ID = " + rule.ID.ToString());
                                        }
                                    }
                                    // FloatConstant writes the parsed value, so the generated
                                    // literal does not depend on how the answer text was
                                    // formatted.
                                    script.Append(FloatConstant(fAnswerValue));
                                    break;
                                case QuestionConditionTypes.FreeTextAnswer:
                                    if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                                        throw new ApplicationException("The source answer is missing for a rule where the source question is " + rule.Source.QuestionName + ". Rule ID = " + rule.ID.ToString());

                                    if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomFunction || rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomScript)
                                    {
                                        script.Append(GetLikeNotLikeCondition(rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomFunction, valueString, rule.RuleConditionSearchString, true));
                                    }
                                    else
                                    {
                                        script.Append(StringInQuotes(rule.Source.AnswerValue));
                                    }
                                    break;
                                // List answers are compared by answer name, not by answer value,
                                // and the name must be non-empty.
                                case QuestionConditionTypes.FromList:
                                    if (rule.Source.AnswerName == null || rule.Source.AnswerName.Length == 0)
                                        throw new ApplicationException("The source answer is missing or invalid for a rule where the source question is " + rule.Source.QuestionName + ". Rule ID = " + rule.ID.ToString());

                                    if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomFunction || rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomScript)
                                    {
                                        script.Append(GetLikeNotLikeCondition(rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomFunction, valueString, rule.RuleConditionSearchString, true));
                                    }
                                    else
                                    {
                                        script.Append(StringInQuotes(rule.Source.AnswerName));
                                    }
                                    break;
                                default:
                                    throw new NotImplementedException("Script generation does not yet support question type " + rule.Source.QuestionConditionType.ToString() + ". Rule ID = " + rule.ID.ToString());
                            }

                            // Empty and NotEmpty add a comparison with zero after the operand, for
                            // each question answer type.
                            if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.Empty)
                            {
                                script.Append(" = 0");
                            }
                            else if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotEmpty)
                            {
                                script.Append(" <> 0");
                            }

                            // When requested, a visibility test for the question is appended after
                            // the comparison, so it is ANDed with it inside the same clause.
                            if (rule.Source.CheckVisibility == true)
                                script.Append(this.GenerateSingleCondtionVisibilityCheck(qv));
                        }
                        break;
                    case SimpleRuleQuestionTypes.WindowDimension:
                    case SimpleRuleQuestionTypes.WindowSetDimension:
                    case SimpleRuleQuestionTypes.WindowGroupDimension:
                        // Dimension sources follow the question path, but always write the "value
                        // operator" prefix and compare the dimension's value variable.
                        DimensionVariable dv = this.FindOrCreateDimension(rule.Source, false, false);
                        DimensionValueVariable dvv = null;
                        if (dv != null)
                            dvv = dv.ValueVariable;
                        if (rule.ConditionTarget != ConditionTargetType.Window)
                        {
                            MultipleUnitsConditionFunction cf = this.FindOrCreateMultipleUnitsConditionFunction(rule, rule.Source, dv);
                            script.Append(cf.FullVariableName + "()");
                        }
                        else
                        {
                            dv.Used = true;
                            dvv.Used = true;
                            script.Append(dvv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.SourceQuestionCondition) + " ");
                            switch (rule.Source.QuestionConditionType)
                            {
                                // List answers for dimensions are compared by quoted answer name;
                                // the error message names the dimension.
                                case QuestionConditionTypes.FromList:
                                    if (rule.Source.AnswerName == null || rule.Source.AnswerName.Length == 0)
                                        throw new ApplicationException("The source answer is missing or invalid for a rule where the source dimensions is " + rule.Source.DimensionName + ".  Rule ID = " + rule.ID.ToString());
                                    script.Append(StringInQuotes(rule.Source.AnswerName));
                                    break;
                                case QuestionConditionTypes.FreeNumericAnswer:
                                    if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                                        throw new ApplicationException("The source answer is missing for a rule where the source dimension is " + rule.Source.DimensionName + ".  Rule ID = " + rule.ID.ToString());
                                    float fDimAnswerValue = 0F;
                                    // Numeric dimension answers use the same current-culture then
                                    // invariant-culture parsing as numeric question answers.
                                    if (float.TryParse(rule.Source.AnswerValue, NumberStyles.Float, CultureInfo.CurrentCulture, out fDimAnswerValue) == false)
                                    {
                                        try
                                        {
                                            fDimAnswerValue = float.Parse(rule.Source.AnswerValue, CultureInfo.InvariantCulture);
                                        }
                                        catch
                                        {
                                            throw new ApplicationException("The source answer " + rule.Source.AnswerValue + " is not a valid answer for FreeNumeric question " + rule.Source.QuestionName + ".  Rule ID = " + rule.ID.ToString());
                                        }
                                    }
                                    script.Append(FloatConstant(fDimAnswerValue));
                                    break;
                            }
                            if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.Empty)
                            {
                                script.Append(" = 0");
                            }
                            else if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotEmpty)
                            {
                                script.Append(" <> 0");
                            }
                            if (rule.Source.CheckVisibility == true)
                                script.Append(this.GenerateSingleCondtionVisibilityCheck(dv));
                        }
                        break;
                    case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                        // Extensible mull questions are always compared directly, whatever
                        // ConditionTarget holds, and their value variable is flagged as used at
                        // once.
                        QuestionVariable<Int32> emqv = FindOrCreateExtensibleMullQuestion(rule.Source, true);
                        QuestionValueVariable emqvv = emqv.ValueVariable;
                        emqvv.Used = true;
                        if (rule.ConditionTypes.SourceQuestionCondition != ConditionTypes.CustomFunction && rule.ConditionTypes.SourceQuestionCondition != ConditionTypes.CustomScript)
                            script.Append(emqvv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.SourceQuestionCondition) + " ");

                        switch (rule.Source.QuestionConditionType)
                        {
                            case QuestionConditionTypes.FreeNumericAnswer:
                                if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                                    throw new ApplicationException("The source answer is missing for a rule where the source extensible mull question is " + rule.Source.QuestionName + ".  Rule ID = " + rule.ID.ToString());
                                float fAnswerValue = 0F;
                                try
                                {
                                    // Unlike the question and dimension paths, this parse uses
                                    // only the current culture, so text it rejects throws without
                                    // an invariant retry.
                                    fAnswerValue = float.Parse(rule.Source.AnswerValue);
                                }
                                catch
                                {
                                    throw new ApplicationException("The source answer " + rule.Source.AnswerValue + " is not a valid answer for FreeNumeric extensible mull question " + rule.Source.QuestionName + ".  Rule ID = " + rule.ID.ToString());
                                }
                                script.Append(FloatConstant(fAnswerValue));
                                break;
                            case QuestionConditionTypes.FreeTextAnswer:
                                if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                                    throw new ApplicationException("The source answer is missing for a rule where the source extensible mull question is " + rule.Source.QuestionName + ".  Rule ID = " + rule.ID.ToString());

                                // For CustomFunction or CustomScript the expression is built from
                                // the value variable's full name and the rule's search string,
                                // matching the question path without the override wrapping.
                                if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomFunction || rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomScript)
                                {
                                    script.Append(GetLikeNotLikeCondition(rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.CustomFunction, emqvv.FullVariableName, rule.RuleConditionSearchString, true));
                                }
                                else
                                {
                                    script.Append(StringInQuotes(rule.Source.AnswerValue));
                                }
                                break;
                            case QuestionConditionTypes.FromList:
                                if (rule.Source.AnswerName == null || rule.Source.AnswerName.Length == 0)
                                    throw new ApplicationException("The source answer is missing or invalid for a rule where the source extensible mull question is " + rule.Source.QuestionName + ".  Rule ID = " + rule.ID.ToString());
                                script.Append(StringInQuotes(rule.Source.AnswerName));
                                break;
                        }

                        if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.Empty)
                        {
                            script.Append(" = 0");
                        }
                        else if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotEmpty)
                        {
                            script.Append(" <> 0");
                        }

                        if (rule.Source.CheckVisibility == true)
                            script.Append(this.GenerateSingleCondtionVisibilityCheck(emqv));
                        break;
                    case SimpleRuleQuestionTypes.MullQuestion:
                        // Mull questions resolve a single value variable and are always compared
                        // directly; only list and numeric answers produce an operand.
                        QuestionValueVariable mllqv = FindOrCreateMullValue(rule.Source);
                        mllqv.Used = true;
                        script.Append(mllqv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.SourceQuestionCondition) + " ");
                        switch (rule.Source.QuestionConditionType)
                        {
                            case QuestionConditionTypes.FromList:
                                if (rule.Source.AnswerName == null || rule.Source.AnswerName.Length == 0)
                                    throw new ApplicationException("The source answer is missing or invalid for a rule where the mull question.  Rule ID = " + rule.ID.ToString());
                                script.Append(StringInQuotes(rule.Source.AnswerName));
                                break;
                            case QuestionConditionTypes.FreeNumericAnswer:
                                if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                                    throw new ApplicationException("The source answer is missing for a rule for the mull question.  Rule ID = " + rule.ID.ToString());
                                float fMullAnswerValue = 0F;
                                try
                                {
                                    // Current-culture parsing only, as for extensible mull
                                    // questions.
                                    fMullAnswerValue = float.Parse(rule.Source.AnswerValue);
                                }
                                catch
                                {
                                    throw new ApplicationException("The source answer " + rule.Source.AnswerValue + " is not a valid answer for the mull question.  Rule ID = " + rule.ID.ToString());
                                }
                                script.Append(FloatConstant(fMullAnswerValue));
                                break;
                        }

                        if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.Empty)
                        {
                            script.Append(" = 0");
                        }
                        else if (rule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotEmpty)
                        {
                            script.Append(" <> 0");
                        }
                        break;
                    case SimpleRuleQuestionTypes.GrilleApp:
                        {
                            if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                            {
                                throw new ApplicationException("The source answer is missing for a rule where the source question is the grille app. Rule ID = " + rule.ID.ToString());
                            }
                            // Grille app values read from the grille app container. The answer
                            // text is inserted as a literal exactly as stored, without quoting or
                            // parsing.
                            sv = m_GAVariables.FindVariable(VAR_GAI);
                            if (rule.ConditionTarget != ConditionTargetType.Window)
                                script.Append(FindOrCreateMultipleUnitsConditionFunction(m_GAVariables, rule, sv, rule.ConditionTypes.SourceQuestionCondition).FullVariableName + "()");
                            else
                            {
                                sv.Used = true;
                                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.SourceQuestionCondition) + " " + rule.Source.AnswerValue);
                            }
                        }
                        break;
                    case SimpleRuleQuestionTypes.GrillePattern:
                        {
                            if (rule.Source.AnswerValue == null || rule.Source.AnswerValue.Length == 0)
                            {
                                throw new ApplicationException("The source answer is missing for a rule where the source question is the grille pattern. Rule ID = " + rule.ID.ToString());
                            }
                            // Grille pattern values come from the unit/subunit container,
                            // otherwise matching the grille app case, with the answer text
                            // inserted unchanged.
                            sv = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                            if (rule.ConditionTarget != ConditionTargetType.Window)
                                script.Append(FindOrCreateMultipleUnitsConditionFunction(m_UnitOrSubunitVariables, rule, sv, rule.ConditionTypes.SourceQuestionCondition).FullVariableName + "()");
                            else
                            {
                                sv.Used = true;
                                script.Append(sv.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.SourceQuestionCondition) + " " + rule.Source.AnswerValue);
                            }
                        }
                        break;
                    default:
                        throw new NotImplementedException("Script generation does not yet support simple rule question type " + rule.Source.Type.ToString() + ". Rule ID = " + rule.ID.ToString());
                }
            }

            // Measured before any custom script is added, so it is true only when at least one
            // clause, including any extra condition, was written into the buffer.
            bool GeneratedRule = (script.Length > 0);
            // Tells the custom generators whether their output follows a condition, either one
            // written in this call or an earlier rule's condition when AndEqual is set.
            bool hasExtraCondition = (GeneratedRule || AndEqual);

            string customFunctionScript = GenerateSingleCustomCondition(rule, hasExtraCondition);

            if (rule.CustomCalculation != null)
            {
                // Can only generate custom calculation on 1017.4 and up.
                if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("3.5.1017.4")))
                {
                    // Because string concatenation treats null as empty, customFunctionScript is
                    // non-null after this line even when no custom condition was generated. Any
                    // custom calculation therefore also counts as a custom condition below.
                    customFunctionScript += this.GenerateSingleCustomCalculation(rule, rule.CustomCalculation, hasExtraCondition, false);
                }
                else
                {
                    throw new ApplicationException("Custom calculations cannot be generated for standard PK before PK version 1017.4. Please update your standard PK to this version or later, or remove the custom calculations from your rules.");
                }
            }

            // A non-null result counts as a custom condition even when it is empty.
            bool hasCustomCondition = customFunctionScript != null;

            // Any custom condition or calculation is rejected when the standard PK libraries do
            // not support custom functions; this check runs before any statement is assembled.
            if (hasCustomCondition == true && SupportsCustomFunctions() == false)
            {
                throw new NotSupportedException("One or more of your rules uses a custom condition function. Custom functions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK libraries. (rule ID " + rule.ID.ToString() + ")");
            }

            string ruleScript = string.Empty;

            if (GeneratedRule == true)
            {
                // Drops the leading AND_SCRIPT by length and ends the clause text with a line
                // break, so any custom script that follows starts on its own line.
                script.Remove(0, AND_SCRIPT.Length);
                script.AppendLine();

                // Builds "<indent>tmpCondition <Equals operator> " followed by the clauses. With
                // AndEqual it becomes "<indent>tmpCondition <Equals operator> tmpCondition AndAlso
                // <clauses>", so the earlier rule's result is kept and ANDed with this one.
                ruleScript = m_sIndent + "tmpCondition " + GetConditionTypeCharacter(ConditionTypes.Equals) + " ";

                if (AndEqual)
                {
                    ruleScript += "tmpCondition AndAlso ";
                }

                ruleScript += script.ToString();

                if (hasCustomCondition)
                {
                    ruleScript += customFunctionScript;
                }
            }
            else if (hasCustomCondition)
            {
                // With no clauses, the custom script is returned on its own, without a
                // tmpCondition assignment from this method.
                ruleScript = customFunctionScript;
            }
            else if (!AndEqual)
            {
                // A rule with no conditions that does not continue an earlier rule gets the
                // empty-condition script. With AndEqual set, ruleScript stays an empty string and
                // tmpCondition is left unchanged.
                ruleScript = GetScriptForEmptyCondition();
            }

            return ruleScript;
        }
    }
}
