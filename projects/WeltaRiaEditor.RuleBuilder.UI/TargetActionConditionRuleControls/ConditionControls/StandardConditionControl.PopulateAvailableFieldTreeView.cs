using System;
using System.Collections.Generic;
using System.Windows.Forms;
using WeltaRiaEditor.PKToolsApplicationObject;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.PKToolsDataAccess;
using WeltaRiaEditor.RuleBuilder.Core;
using Strings = WeltaRiaEditor.RuleBuilder.UI.Strings;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    /// <summary>
    /// Base control for type Condition
    /// </summary>
    public partial class StandardConditionControl : BaseControl
    {
        /// <summary>
        /// method to populate available fields treeview
        /// with tree breakdown of available fields - depending
        /// on the control options, only portion of the breakdown
        /// will display
        /// </summary>
        private void PopulateAvailableFieldTreeView()
        {
            // Every call rebuilds the whole tree from nothing. Without this clear, a repeated call
            // would append a second copy of each section. The later lookups by name, such as
            // Nodes["QuoteHeader"], would then find the first, older copy and put new children
            // under it.
            tvAvailableFields.Nodes.Clear();

            #region secondary targets

            // there are 3 secondary target types:
            //
            // base unit - unit template that contains bom unit being edited
            //
            // parent assembly - unit / accessory template that contains bom assembly being edited
            // not available for BASE UNIT (treeview can't display recursive breakdown)
            //
            // parent part - unit / accessory template that contains bom part being edited
            // only available for PART and LIST OF MATERIALS
            //
            // only adding node to simple rule breakdown

            // line of code to make VS compiler cease intolerable warnings
            TreeNode targetNode = new TreeNode();

            if (SourceRuleDefinition != null)
            {
                // Secondary targets are offered only for simple BOM rule types. They are never
                // offered when the control runs without a source rule, for example as a target,
                // action or dimension control.
                if (BOMHelperFunctions.IsBOMSimpleRuleType(SourceRuleDefinition.RuleType))
                {
                    // create secondary target custom node
                    targetNode.Name = "SecondaryTargets";
                    // The secondary targets root is the first root node. The children below are
                    // attached by looking this root up by its Name, "SecondaryTargets".
                    targetNode.Text = Strings.SecondaryTargets;
                    tvAvailableFields.Nodes.Add(targetNode);

                    // create base unit node
                    targetNode = new TreeNode();
                    targetNode.Name = "BaseUnit";
                    targetNode.Text = Strings.BomTemplate;

                    // create RuleLookupColumn with proper columntype and template type (if relevent)
                    // and add it to node tag
                    RuleLookupColumn lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.BomTemplate };

                    // use SRQ to store information needed to recreate correct question
                    // when populating breakdown on rule select
                    lookupColumn.SRQ = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.BOMTemplate };

                    // All three secondary target nodes share the BomTemplate column type. Only the
                    // SRQ Type (BOMTemplate, ParentAssembly or ParentPart) tells them apart when
                    // the rule is read back.
                    targetNode.Tag = lookupColumn;

                    // add base unit node to parent node
                    tvAvailableFields.Nodes["SecondaryTargets"].Nodes.Add(targetNode);

                    // create parent assembly node (if applicable)
                    BOMRuleCategories ruleCategory = BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDefinition.RuleType);
                    // The categories listed here and the Part/ListOfMaterials pair below do not
                    // overlap. So a rule gets the parent assembly node, the parent part node, or
                    // neither, but never both. The base unit node is always present.
                    if (ruleCategory == BOMRuleCategories.Characteristic ||
                        ruleCategory == BOMRuleCategories.Dimensioning ||
                        ruleCategory == BOMRuleCategories.RoughOpening ||
                        ruleCategory == BOMRuleCategories.LiteWidth ||
                        ruleCategory == BOMRuleCategories.LiteHeight ||
                        ruleCategory == BOMRuleCategories.SubUnitCharacteristics ||
                        ruleCategory == BOMRuleCategories.ExtensibleMull ||
                        ruleCategory == BOMRuleCategories.ExtensibleMullV2)
                    {
                        targetNode = new TreeNode();
                        targetNode.Name = "ParentAssembly";
                        targetNode.Text = Strings.ParentAssembly;
                        lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.BomTemplate };

                        // use SRQ to store information needed to recreate correct question
                        // when populating breakdown on rule select
                        lookupColumn.SRQ = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.ParentAssembly };

                        targetNode.Tag = lookupColumn;

                        tvAvailableFields.Nodes["SecondaryTargets"].Nodes.Add(targetNode);                    
                    }

                    // create parent part node (if applicable)
                    ruleCategory = BOMHelperFunctions.GetBOMRuleCategory(SourceRuleDefinition.RuleType);
                    if (ruleCategory == BOMRuleCategories.Part ||
                        ruleCategory == BOMRuleCategories.ListOfMaterials)
                    {
                        targetNode = new TreeNode();
                        targetNode.Name = "ParentPart";
                        targetNode.Text = Strings.ParentPart;
                        lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.BomTemplate };

                        // use SRQ to store information needed to recreate correct question
                        // when populating breakdown on rule select
                        lookupColumn.SRQ = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.ParentPart };

                        targetNode.Tag = lookupColumn;

                        tvAvailableFields.Nodes["SecondaryTargets"].Nodes.Add(targetNode);
                    }

                    // create a fresh node for the next section
                    targetNode = new TreeNode();
                }
            }
            #endregion

            #region window

            // This section names and adds targetNode without creating it first. That works because
            // targetNode is always a fresh, unattached node at this point: either the one made at
            // its declaration, or the one made at the end of the secondary targets block. A
            // WinForms TreeNode can belong to only one collection, so reusing a node that is
            // already in the tree would throw.
            if (ShowWindowConditions)
            {
                // add parent node
                targetNode.Name = "Window";
                targetNode.Text = Strings.Window;
                tvAvailableFields.Nodes.Add(targetNode);

                // create reference to parent node
                TreeNode parentNode = targetNode;

                // create child nodes
                // create series node
                targetNode = new TreeNode();
                targetNode.Name = "Series";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_Series;
                // Window fields use the UnitTemplate column type. The window set section repeats
                // the same template types with the WindowSet column type, so ColumnType is what
                // separates a window series from a window set series.
                var lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.UnitTemplate, TemplateType = TemplateTypes.Series };
                targetNode.Tag = lookupColumn;

                // add series node to parent node
                parentNode.Nodes.Add(targetNode);

                // create product type node
                targetNode = new TreeNode();
                targetNode.Name = "ProductType";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_ProductType;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.UnitTemplate, TemplateType = TemplateTypes.ProductType };
                targetNode.Tag = lookupColumn;

                // add product type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create shape node
                targetNode = new TreeNode();
                targetNode.Name = "Shape";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_Shape;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.UnitTemplate, TemplateType = TemplateTypes.Shape };
                targetNode.Tag = lookupColumn;

                // add shape node to parent node
                parentNode.Nodes.Add(targetNode);

                // create shape type node
                targetNode = new TreeNode();
                // Shape type carries no Tag. Code that reads Tag from a selected node gets null
                // here, the same as for the section roots.
                targetNode.Name = "ShapeType";
                targetNode.Text = Strings.ShapeType;

                // add shape type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create product configuration node
                targetNode = new TreeNode();
                targetNode.Name = "ProductConfiguration";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_ProductConfiguration;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.UnitTemplate, TemplateType = TemplateTypes.ProductConfiguration };
                targetNode.Tag = lookupColumn;

                // add product configuration node to parent node
                parentNode.Nodes.Add(targetNode);

                // create base product type node
                targetNode = new TreeNode();
                targetNode.Name = "BaseProductType";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_BaseProductType;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.UnitTemplate, TemplateType = TemplateTypes.BaseProductType };
                targetNode.Tag = lookupColumn;

                // add base product type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create sub unit type node
                targetNode = new TreeNode();
                targetNode.Name = "SubUnitType";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_SubUnitType;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.UnitTemplate, TemplateType = TemplateTypes.SubUnitType };
                targetNode.Tag = lookupColumn;

                // add sub unit type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create sub unit name node
                targetNode = new TreeNode();
                // Sub unit name also carries no Tag, unlike the template-type siblings above it.
                targetNode.Name = "SubUnitName";
                targetNode.Text = Strings.SubUnitName;

                // add sub unit name node to parent node
                parentNode.Nodes.Add(targetNode);

                // create custom sizing node and add to parent - if necessary
                if (ShowCustomSizingConditions)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "CustomSizing";
                    targetNode.Text = Strings.CustomSizing;
                    parentNode.Nodes.Add(targetNode);
                }

                // create window location node and add to parent - if necessary
                if (ShowWindowLocationConditions)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "WindowLocation";
                    targetNode.Text = Strings.WindowLocation;
                    parentNode.Nodes.Add(targetNode);
                }

                // create window da node and add to parent - if necessary
                if (ShowWindowDAConditions)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "WindowDA";
                    targetNode.Text = Strings.WindowDimensions;
                    parentNode.Nodes.Add(targetNode);

                    // get dimension namelist
                    List<Question> windowDimensions = _appObject.DataAccess.GetWindowDimensions();

                    // enumerate loaded window dimensions and populate wda node
                    foreach (Question windowDimension in windowDimensions)
                    {
                        // create child nodes from loaded namelist
                        lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowDATarget };

                        // create simplerulequestion using list of window or windowgroup - quickfix change 8/26/13
                        var srq = new SimpleRuleQuestion
                        {
                            Type = SimpleRuleQuestionTypes.WindowDimension,
                            DimensionID = windowDimension.QuestionID,
                            DimensionName = windowDimension.BackendName,
                            QuestionType = windowDimension.QuestionType
                        };
                        lookupColumn.SRQ = srq;

                        targetNode = new TreeNode();
                        targetNode.Tag = lookupColumn;
                        targetNode.Name = windowDimension.BackendName;
                        targetNode.Text = windowDimension.BackendName;

                        // add da child node to parent node
                        parentNode.Nodes["WindowDA"].Nodes.Add(targetNode);
                    }
                }

                // create window qa node and add to parent - if necessary
                if (ShowWindowQAConditions)
                {
                    // add window qa node for parent
                    targetNode = new TreeNode();
                    targetNode.Name = "WindowQA";
                    targetNode.Text = Strings.WindowQA;
                    parentNode.Nodes.Add(targetNode);

                    // get question groups
                    List<QuestionGroup> questionGroups = _appObject.DataAccess.GetWindowQuestionGroups();

                    // get window questions organized by groupid
                    Dictionary<Guid, List<Question>> questionsByGroupId = _appObject.DataAccess.GetWindowQuestionsByGroupId(false);

                    // Groups are walked in the order the group list returns, so that order decides
                    // the display order. A question whose group id does not appear in the group
                    // list is never shown.
                    foreach (QuestionGroup questionGroup in questionGroups)
                    {
                        // only create subnodes of groupname if there are questions to display
                        if (!questionsByGroupId.ContainsKey(questionGroup.GroupID) ||
                            questionsByGroupId[questionGroup.GroupID] == null ||
                            questionsByGroupId[questionGroup.GroupID].Count <= 0)
                            continue;
                        // The (key, text) overload sets the group node's Name to the GroupID
                        // string. The loop below finds the node again through that same string, so
                        // the key and the lookup must stay in step. GroupName is only the visible
                        // text.
                        parentNode.Nodes["WindowQA"].Nodes.Add(questionGroup.GroupID.ToString(), questionGroup.GroupName);

                        // enumerate window questions within question group 
                        foreach (Question currentWindowQuestion in questionsByGroupId[questionGroup.GroupID])
                        {
                            // create child nodes from loaded namelist
                            lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };

                            // create simplerulequestion using list of window or windowgroup - quickfix change 8/26/13
                            var srq = new SimpleRuleQuestion
                            {
                                Type = SimpleRuleQuestionTypes.WindowQuestion,
                                QuestionID = currentWindowQuestion.QuestionID,
                                QuestionName = currentWindowQuestion.BackendName,
                                GroupName = questionGroup.GroupName,
                                GroupID = questionGroup.GroupID,
                                QuestionType = currentWindowQuestion.QuestionType
                            };
                            lookupColumn.SRQ = srq;

                            targetNode = new TreeNode();
                            targetNode.Tag = lookupColumn;
                            targetNode.Name = currentWindowQuestion.BackendName;
                            targetNode.Text = currentWindowQuestion.BackendName;

                            // add qa child node to group node
                            parentNode.Nodes["WindowQA"].Nodes[questionGroup.GroupID.ToString()].Nodes.Add(targetNode);
                        }
                    }
                }

                // create grille application qa node and add to parent - if necessary
                if (ShowGrilleAppQACondiations)
                {
                    // add grille application qa node for parent
                    targetNode = new TreeNode();
                    targetNode.Name = "GrilleAppQA";
                    targetNode.Text = Strings.GrilleAppQA;
                    parentNode.Nodes.Add(targetNode);

                    // get grille application questions namelist
                    List<Question> grilleAppQuestions = _appObject.DataAccess.GetGrilleAppQuestions(false);

                    // enumerate loaded grille application questions and populate gaq node
                    foreach (Question question in grilleAppQuestions)
                    {
                        // create child nodes from loaded namelist
                        lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };

                        // create simplerulequestion using list of grilleappquestions
                        var srq = new SimpleRuleQuestion
                        {
                            Type = SimpleRuleQuestionTypes.GrilleAppQuestion,
                            QuestionID = question.QuestionID,
                            QuestionName = question.BackendName,
                            QuestionType = question.QuestionType
                        };
                        lookupColumn.SRQ = srq;

                        targetNode = new TreeNode();
                        targetNode.Tag = lookupColumn;
                        targetNode.Name = question.BackendName;
                        targetNode.Text = question.BackendName;

                        // add qa child node to parent node
                        parentNode.Nodes["GrilleAppQA"].Nodes.Add(targetNode);
                    }
                }

                // create grille application node and add to parent - if necessary
                if (ShowGrilleAppConditions)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "GrilleApp";
                    targetNode.Text = Strings.GrilleApp;

                    // set column type to grille application - no template type necessary
                    lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.GrilleApp, SRQ = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.GrilleApplication } };
                    targetNode.Tag = lookupColumn;

                    // add grille application node to parent node
                    parentNode.Nodes.Add(targetNode);
                }

                // create grille pattern node and add to parent - if necessary
                if (ShowGrillePatternConditions)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "GrillePattern";
                    targetNode.Text = Strings.GrillePattern;

                    // set column type to grille pattern - no template type necessary
                    lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.GrillePattern, SRQ = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.GrillePattern } };
                    targetNode.Tag = lookupColumn;

                    // add grille pattern node to parent node
                    parentNode.Nodes.Add(targetNode);
                }

                // create grille pattern qa node and add to parent - if necessary
                if (ShowGrillePatternQAConditions)
                {
                    // add grille pattern qa node for parent
                    targetNode = new TreeNode();
                    targetNode.Name = "GrillePatternQA";
                    targetNode.Text = Strings.GrillePatternQA;
                    parentNode.Nodes.Add(targetNode);

                    // get grille pattern questions namelist
                    List<Question> grillePatternQuestions = _appObject.DataAccess.GetGrillePatternQuestions(false);

                    // enumerate loaded grille pattern questions and populate gpq node
                    foreach (Question question in grillePatternQuestions)
                    {
                        // create child nodes from loaded namelist
                        lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };

                        // create simplerulequestion using list of grillepatternquestions
                        var srq = new SimpleRuleQuestion
                        {
                            Type = SimpleRuleQuestionTypes.GrillePatternQuestion,
                            QuestionID = question.QuestionID,
                            QuestionName = question.BackendName,
                            QuestionType = question.QuestionType
                        };
                        lookupColumn.SRQ = srq;

                        targetNode = new TreeNode();
                        targetNode.Tag = lookupColumn;
                        targetNode.Name = question.BackendName;
                        targetNode.Text = question.BackendName;

                        // add qa child node to parent node
                        parentNode.Nodes["GrillePatternQA"].Nodes.Add(targetNode);
                    }
                }

                // create lookrow node and add to parent - if necessary
                if (ShowLookRow)
                {
                    // create lookrow node
                    targetNode = new TreeNode();
                    // This node's Name comes from the class constant NODENAME_LOOKROW, so code
                    // elsewhere can match it without depending on a literal. The node has no Tag.
                    targetNode.Name = NODENAME_LOOKROW;
                    targetNode.Text = Strings.LookRow;

                    // add lookrow node to parent node
                    parentNode.Nodes.Add(targetNode);
                }
            }

            #endregion

            #region window set

            // A window set root is always added after the clear, and it is the only root with this
            // name. So looking it up through tvAvailableFields.Nodes["WindowSet"] below reaches
            // the same node as parentNode.
            if (ShowWindowSetConditions)
            {
                // add parent node
                targetNode = new TreeNode();
                targetNode.Name = "WindowSet";
                targetNode.Text = Strings.WindowSet;
                tvAvailableFields.Nodes.Add(targetNode);

                // create reference to parent node
                TreeNode parentNode = targetNode;

                // create child nodes
                // create series node
                targetNode = new TreeNode();
                targetNode.Name = "Series";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_Series;
                var lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowSet, TemplateType = TemplateTypes.Series };
                targetNode.Tag = lookupColumn;

                // add series node to parent node
                parentNode.Nodes.Add(targetNode);

                // create product type node
                targetNode = new TreeNode();
                targetNode.Name = "ProductType";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_ProductType;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowSet, TemplateType = TemplateTypes.ProductType };
                targetNode.Tag = lookupColumn;

                // add product type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create shape node
                targetNode = new TreeNode();
                targetNode.Name = "Shape";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_Shape;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowSet, TemplateType = TemplateTypes.Shape };
                targetNode.Tag = lookupColumn;

                // add shape node to parent node
                parentNode.Nodes.Add(targetNode);

                // create shape type node
                targetNode = new TreeNode();
                targetNode.Name = "ShapeType";
                targetNode.Text = Strings.ShapeType;

                // add shape type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create product configuration node
                targetNode = new TreeNode();
                targetNode.Name = "ProductConfiguration";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_ProductConfiguration;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowSet, TemplateType = TemplateTypes.ProductConfiguration };
                targetNode.Tag = lookupColumn;

                // add product configuration node to parent node
                parentNode.Nodes.Add(targetNode);

                // create base product type node
                targetNode = new TreeNode();
                targetNode.Name = "BaseProductType";
                targetNode.Text = PKToolsBusinessLogic.Strings.TemplateTypes_BaseProductType;
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowSet, TemplateType = TemplateTypes.BaseProductType };
                targetNode.Tag = lookupColumn;

                // add base product type node to parent node
                parentNode.Nodes.Add(targetNode);

                // create wsd node and add to parent - if necessary
                if (ShowWindowSetDimensions)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "WindowSetDimensions";
                    targetNode.Text = Strings.WindowSetDimensions;
                    // This goes through the root collection by name rather than through
                    // parentNode; both resolve to the window set root.
                    tvAvailableFields.Nodes["WindowSet"].Nodes.Add(targetNode);

                    // get dimension namelist
                    List<Question> windowSetDimensions = _appObject.DataAccess.GetWindowsetDimensions();

                    // enumerate loaded widnwo set dimensions and populate wsd node
                    foreach (Question dimension in windowSetDimensions)
                    {
                        // create child nodes from loaded namelist
                        lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowDATarget };

                        // create simplerulequestion using list of window or windowgroup
                        var srq = new SimpleRuleQuestion
                        {
                            Type = SimpleRuleQuestionTypes.WindowSetDimension,
                            DimensionID = dimension.QuestionID,
                            DimensionName = dimension.BackendName,
                            QuestionType = dimension.QuestionType
                        };
                        lookupColumn.SRQ = srq;

                        targetNode = new TreeNode();
                        targetNode.Tag = lookupColumn;
                        targetNode.Name = dimension.BackendName;
                        targetNode.Text = dimension.BackendName;

                        // add da child node to parent node
                        tvAvailableFields.Nodes["WindowSet"].Nodes["WindowSetDimensions"].Nodes.Add(targetNode);
                    }
                }

                // create Layout Question namelist and add to parent
                targetNode = new TreeNode
                {
                    Name = "Layout Questions",
                    Text = Strings.LayoutQuestions
                };
                // Layout questions are questions that use layout as the target
                tvAvailableFields.Nodes["WindowSet"].Nodes.Add(targetNode);

                // get layout questions namelist
                List<Question> layoutQuestions = _appObject.DataAccess.GetLayoutQuestions(false);

                // enumerate loaded questions and populate child nodes
                foreach (Question layoutQuestion in layoutQuestions)
                {
                    // create child nodes from loaded namelist
                    lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };
                    var srq = new SimpleRuleQuestion
                    {
                        Type = SimpleRuleQuestionTypes.LayoutQuestion,
                        QuestionID = layoutQuestion.QuestionID,
                        QuestionName = layoutQuestion.BackendName,
                        QuestionType = layoutQuestion.QuestionType
                    };
                    lookupColumn.SRQ = srq;

                    // Unlike the other question leaves, layout questions show DisplayName while
                    // keeping BackendName as the Name. Lookups by Name therefore still use the
                    // backend name.
                    targetNode = new TreeNode
                    {
                        Tag = lookupColumn,
                        Name = layoutQuestion.BackendName,
                        Text = layoutQuestion.DisplayName
                    };

                    // add layout question child node to parent node
                    tvAvailableFields.Nodes["WindowSet"].Nodes["Layout Questions"].Nodes.Add(targetNode);
                }
            }
            #endregion

            #region wrapping

            // The whole wrapping section depends on ShowWrappingQAConditions. Width and height
            // appear only inside it, and only when ShowWrappingWidthHeight is also set.
            if (ShowWrappingQAConditions)
            {
                // add parent node
                targetNode = new TreeNode();
                targetNode.Name = "Wrapping";
                targetNode.Text = Strings.Wrapping;
                tvAvailableFields.Nodes.Add(targetNode);

                // create reference to parent node
                TreeNode parentNode = targetNode;

                // add wrapping qa node for parent
                targetNode = new TreeNode();
                targetNode.Name = "WrappingQA";
                targetNode.Text = Strings.WrappingQA;
                parentNode.Nodes.Add(targetNode);

                // get question groups
                List<QuestionGroup> questionGroups = _appObject.DataAccess.GetWrappingQuestionGroups();

                // get wrapping questions organized by groupid
                Dictionary<Guid, List<Question>> questionsByGroupId = _appObject.DataAccess.GetWrappingQuestionsByGroupId(false);

                foreach (QuestionGroup questionGroup in questionGroups)
                {
                    // only create subnodes of groupname if there are questions to display
                    if (!questionsByGroupId.ContainsKey(questionGroup.GroupID) ||
                        questionsByGroupId[questionGroup.GroupID] == null ||
                        questionsByGroupId[questionGroup.GroupID].Count <= 0)
                    {
                        continue;
                    }
                    // The group node's Name is the GroupID string, as in the window QA section.
                    // The inner loop finds it again by that key, so GroupName can be shown freely
                    // while the Guid stays the lookup key.
                    parentNode.Nodes["WrappingQA"].Nodes.Add(questionGroup.GroupID.ToString(), questionGroup.GroupName);

                    // enumerate wrapping questions within question group 
                    foreach (Question currentWindowQuestion in questionsByGroupId[questionGroup.GroupID])
                    {
                        // create child nodes from loaded namelist
                        var lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };
                        var srq = new SimpleRuleQuestion
                        {
                            Type = SimpleRuleQuestionTypes.WrappingQuestion,
                            QuestionID = currentWindowQuestion.QuestionID,
                            QuestionName = currentWindowQuestion.BackendName,
                            GroupName = questionGroup.GroupName,
                            GroupID = questionGroup.GroupID,
                            QuestionType = currentWindowQuestion.QuestionType
                        };
                        lookupColumn.SRQ = srq;

                        targetNode = new TreeNode();
                        targetNode.Tag = lookupColumn;
                        targetNode.Name = currentWindowQuestion.BackendName;
                        targetNode.Text = currentWindowQuestion.BackendName;

                        // add qa child node to group node
                        parentNode.Nodes["WrappingQA"].Nodes[questionGroup.GroupID.ToString()].Nodes.Add(targetNode);
                    }
                }

                // create wrapping width node and add to parent - if necessary
                if (ShowWrappingWidthHeight)
                {
                    targetNode = new TreeNode();
                    targetNode.Name = "WrappingWidth";
                    targetNode.Text = Strings.WrappingWidth;

                    // set column type to wrapping width 
                    var lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WrappingWidth };
                    // Wrapping width and height carry only a column type, with no SRQ. The column
                    // type alone identifies them.
                    targetNode.Tag = lookupColumn;

                    // add wrapping widht node to parent node
                    parentNode.Nodes.Add(targetNode);

                    // create wrapping height node and add to parent
                    targetNode = new TreeNode();
                    targetNode.Name = "WrappingHeight";
                    targetNode.Text = Strings.WrappingHeight;

                    // set column type to wrapping height 
                    lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WrappingHeight };
                    targetNode.Tag = lookupColumn;

                    // add wrapping height node to parent node
                    parentNode.Nodes.Add(targetNode);
                }
            }
            #endregion

            #region mull
            if (ShowMullConditions)
            { 
                // The mull root is kept in its own variable. Its children are added through
                // mullNode rather than by a name lookup, so the shared targetNode can be reused
                // for each child.
                TreeNode mullNode = new TreeNode
                {
                    Name = "Mull",
                    Text = Strings.Mull
                };

                // add parent node
                tvAvailableFields.Nodes.Add(mullNode);

                // create child nodes

                // create mull value question node
                targetNode = new TreeNode
                {
                    Name = "MullValueQuestion",
                    Text = Strings.MullValueQuestion
                };
                RuleLookupColumn lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };
                // The mull value question node stands for mull questions as a whole. It has no
                // question id, and QuestionTypes.All leaves the type open.
                lookupColumn.SRQ = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.MullQuestion, QuestionType = QuestionTypes.All };
                targetNode.Tag = lookupColumn;

                // add mull value question node to parent node
                mullNode.Nodes.Add(targetNode);

                // create mull length node
                targetNode = new TreeNode
                {
                    Name = "MullLength",
                    Text = Strings.MullLength
                };
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.Mull };
                targetNode.Tag = lookupColumn;

                // add mull length node to parent node
                mullNode.Nodes.Add(targetNode);

                // create mull thickness node
                targetNode = new TreeNode
                {
                    Name = "MullThickness",
                    Text = Strings.MullThickness
                };
                // The node is labelled thickness, but its column type is MullWidth. The column
                // type is what goes into the lookup column.
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.MullWidth };
                targetNode.Tag = lookupColumn;

                // add mull thickness node to parent node
                mullNode.Nodes.Add(targetNode);

                // create mull option node
                targetNode = new TreeNode
                {
                    Name = "MullOption",
                    Text = Strings.MullOption
                };
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.MullOption };
                targetNode.Tag = lookupColumn;

                // add mull option node to parent node
                mullNode.Nodes.Add(targetNode);

                // create mull orientation node
                targetNode = new TreeNode
                {
                    Name = "MullOrientation",
                    Text = Strings.MullOrientation
                };
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.MullOrientation };
                targetNode.Tag = lookupColumn;

                // add mull orientation node to parent node
                mullNode.Nodes.Add(targetNode);

                // create mull type node
                targetNode = new TreeNode
                {
                    Name = "MullType",
                    Text = Strings.MullType
                };
                lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.MullType };
                targetNode.Tag = lookupColumn;

                // add mull type node to parent node
                mullNode.Nodes.Add(targetNode);

                // create extensible mull options node
                List<Question> extensibleMullQuestions = _appObject.DataAccess.GetExtensibleMullQuestions();
                // The extensible mull parent is added only when at least one question exists, and
                // a null list is treated as empty.
                if (extensibleMullQuestions != null && extensibleMullQuestions.Count > 0)
                {
                    // create extensible mull question parent node
                    TreeNode extensibleMullQuestionNode = new TreeNode
                    {
                        Name = "ExtensibleMullQuestions",
                        Text = Strings.ExtensibleMullQuestions
                    };

                    // create child nodes from loaded namelist
                    foreach (Question currentExtensibleMullQuestion in extensibleMullQuestions)
                    {
                        // create child nodes from loaded namelist
                        var lookupColumnExmq = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowQATarget };
                        var srq = new SimpleRuleQuestion
                        {
                            Type = SimpleRuleQuestionTypes.MullExtensibleQuestion,
                            ExtensibleMullQuestionID = currentExtensibleMullQuestion.QuestionIDInt,
                            QuestionName = currentExtensibleMullQuestion.BackendName,
                            QuestionType = currentExtensibleMullQuestion.QuestionType
                        };
                        lookupColumnExmq.SRQ = srq;

                        targetNode = new TreeNode();
                        targetNode.Tag = lookupColumnExmq;
                        targetNode.Name = currentExtensibleMullQuestion.BackendName;
                        targetNode.Text = currentExtensibleMullQuestion.BackendName;

                        // add qa child node to group node
                        extensibleMullQuestionNode.Nodes.Add(targetNode);
                    }

                    // The parent is attached only after its children are filled, so the tree never
                    // shows it half built.
                    mullNode.Nodes.Add(extensibleMullQuestionNode);
                }
            }
            #endregion

            #region window group

            // The window group root, its dimensions node, and the width and height nodes are all
            // added whenever this option is set. With no dimensions loaded, the dimensions node
            // stays empty.
            if (ShowWindowGroupConditions)
            {
                // add parent node
                targetNode = new TreeNode();
                targetNode.Name = "WindowGroup";
                targetNode.Text = Strings.WindowGroup;
                tvAvailableFields.Nodes.Add(targetNode);

                // create reference to parent node
                TreeNode parentNode = targetNode;

                // create wgd node and add to parent
                targetNode = new TreeNode();
                targetNode.Name = "WindowGroupDimensions";
                targetNode.Text = Strings.WindowGroupDimensions;
                parentNode.Nodes.Add(targetNode);

                // get dimension namelist
                List<Question> windowGroupDimensions = _appObject.DataAccess.GetWindowgroupDimensions();

                // enumerate loaded window group dimensions and populate wgd node
                foreach (Question windowGroupDimension in windowGroupDimensions)
                {
                    // create child nodes from loaded namelist
                    var lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowDATarget };

                    // create simplerulequestion using list of window or windowgroup
                    var srq = new SimpleRuleQuestion
                    {
                        Type = SimpleRuleQuestionTypes.WindowGroupDimension,
                        DimensionID = windowGroupDimension.QuestionID,
                        DimensionName = windowGroupDimension.BackendName,
                        QuestionType = windowGroupDimension.QuestionType
                    };
                    lookupColumn.SRQ = srq;

                    targetNode = new TreeNode();
                    targetNode.Tag = lookupColumn;
                    targetNode.Name = windowGroupDimension.BackendName;
                    targetNode.Text = windowGroupDimension.BackendName;

                    // add da child node to parent node
                    tvAvailableFields.Nodes["WindowGroup"].Nodes["WindowGroupDimensions"].Nodes.Add(targetNode);
                }

                // create window group width node and add to parent
                targetNode = new TreeNode();
                targetNode.Name = "WindowGroupWidth";
                targetNode.Text = Strings.WindowGroupWidth;

                // set column type to window group width 
                var windowGroupWidthLookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowGroupWidth };
                targetNode.Tag = windowGroupWidthLookupColumn;

                // add wgw node to parent node
                parentNode.Nodes.Add(targetNode);

                // create window group height node and add to parent
                targetNode = new TreeNode();
                targetNode.Name = "WindowGroupHeight";
                targetNode.Text = Strings.WindowGroupHeight;

                // set column type to window group height 
                var windowGroupHeightLookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.WindowGroupHeight };
                targetNode.Tag = windowGroupHeightLookupColumn;

                // add wgh node to parent node
                parentNode.Nodes.Add(targetNode);
            }

            #endregion

            #region custom functions

            // With a source rule (simple rule mode), the rule type decides whether custom
            // functions show. Otherwise the CustomFunctionType passed to the control decides.
            bool showCustomFunctions;


            // when in simple rule mode, use source rule to determine type
            // otherwise, this control is being used as target/action/dimension control
            // so use passed in rule type
            if (SourceRuleDefinition != null)
                showCustomFunctions = CustomFunction.GetCustomFunctionConditionType(SourceRuleDefinition.RuleType) != CustomFunctionTypes.None;
            else
                showCustomFunctions = CustomFunctionType != CustomFunctionTypes.None;

            if (showCustomFunctions)
            {
                // The list is always fetched with CustomFunctionType and PriceBookID, even when
                // the decision to show it came from the source rule's type.
                KeyValuePair<string, int>[] customFunctions = _appObject.DataAccess.GetCustomFunctions(CustomFunctionType, PriceBookID);

                // A null or empty result adds no custom functions root, so the section disappears
                // instead of showing an empty node.
                if (customFunctions != null && customFunctions.Length > 0)
                {
                    // create custom functions parent node
                    targetNode = new TreeNode();
                    targetNode.Name = "CustomFunctions";
                    targetNode.Text = Strings.CustomFunctions;
                    tvAvailableFields.Nodes.Add(targetNode);

                    // The key is both the Name and the Text. The int value becomes the lookup
                    // column ID, which is what identifies the function when the rule is stored.
                    foreach (KeyValuePair<string, int> customFunction in customFunctions)
                    {
                        // create custom function child node
                        targetNode = new TreeNode();
                        targetNode.Name = customFunction.Key;
                        targetNode.Text = customFunction.Key;

                        // create lookup column, set type and id
                        var lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.CustomFunction, ID = customFunction.Value };

                        // tag control for proper node retrieval from db
                        targetNode.Tag = lookupColumn;

                        // add child node to parent node
                        tvAvailableFields.Nodes["CustomFunctions"].Nodes.Add(targetNode);
                    }
                }
            }

            #endregion

            #region custom calculations

            if (ShowCustomCalculations)
            {
                var customCalculations = _appObject.DataAccess.GetRuleCustomCalculations();

                // As with custom functions, no custom calculations root is added when there are
                // none.
                if (customCalculations != null && customCalculations.Count > 0)
                {
                    // create custom calculations parent node
                    targetNode = new TreeNode();
                    targetNode.Name = "CustomCalculations";
                    targetNode.Text = Strings.CustomCalculations;
                    tvAvailableFields.Nodes.Add(targetNode);

                    // The key is shown and used as the Name, and the value becomes the lookup
                    // column ID.
                    foreach (KeyValuePair<string, int> customCalculation in customCalculations)
                    {
                        // create custom calculation child node
                        targetNode = new TreeNode();
                        targetNode.Name = customCalculation.Key;
                        targetNode.Text = customCalculation.Key;

                        // create lookup column, set type and id
                        RuleLookupColumn lookupColumn = new RuleLookupColumn { ColumnType = RuleLookupColumnTypes.CustomCalculation, ID = customCalculation.Value };

                        // tag control for proper node retrieval from db
                        targetNode.Tag = lookupColumn;

                        // add child node to parent node
                        tvAvailableFields.Nodes["CustomCalculations"].Nodes.Add(targetNode);
                    }
                }
            }

            #endregion

            #region quote header

            // add parent node
            targetNode = new TreeNode();
            // The quote header section is always built, whatever the control options and whether
            // or not a source rule is set.
            targetNode.Name = "QuoteHeader";
            targetNode.Text = Strings.QuoteHeader;
            tvAvailableFields.Nodes.Add(targetNode);

            // create quote effective date node
            targetNode = new TreeNode();
            // Quote effective date carries no Tag, like the other quote header leaves.
            targetNode.Name = "QuoteEffectiveDate";
            targetNode.Text = Strings.QuoteEffectiveDate;

            // add quote effective date node to parent node
            tvAvailableFields.Nodes["QuoteHeader"].Nodes.Add(targetNode);

            // create internal user node
            targetNode = new TreeNode();
            // The internal user node's Name and Text come from class constants so that other code
            // can match the node by name.
            targetNode.Name = NODENAME_INTERNALUSER;
            targetNode.Text = NODETEXT_INTERNALUSER;

            // add internal user node to parent node
            tvAvailableFields.Nodes["QuoteHeader"].Nodes.Add(targetNode);

            // create available product group node
            targetNode = new TreeNode();
            targetNode.Name = "AvailableProductGroup";
            targetNode.Text = Strings.AvailableProductGroup;

            // add available product group node
            tvAvailableFields.Nodes["QuoteHeader"].Nodes.Add(targetNode);

            // create quote header customer node
            targetNode = new TreeNode();
            targetNode.Name = "QuoteClient";
            targetNode.Text = Strings.QuoteClient;
            tvAvailableFields.Nodes["QuoteHeader"].Nodes.Add(targetNode);
            // The reference is kept because targetNode is reused for the configurator context node
            // below. The client, grouping and pricing nodes must hang off this node, not off
            // whatever targetNode holds later.
            TreeNode quoteClientNode = targetNode;

            // create customer node
            TreeNode clientNode = new TreeNode();
            // The client node is always added. The variable is reused below for the grouping
            // leaves once this node is attached.
            clientNode.Name = "Client";
            clientNode.Text = Strings.Client;

            // add customer node to parent node
            quoteClientNode.Nodes.Add(clientNode);

            // create customer groupings node
            List<string> clientGroupingTypes = _appObject.DataAccess.GetDistinctClientGroupingTypes();

            // The grouping list is read without a null check, so it is expected to be non-null. An
            // empty list adds no client groupings node.
            if (clientGroupingTypes.Count > 0)
            {
                var tnClientGroupings = new TreeNode();
                tnClientGroupings.Name = NODENAME_CPCLIENTGROUPINGS;
                tnClientGroupings.Text = NODETEXT_CPCLIENTGROUPINGS;
                quoteClientNode.Nodes.Add(tnClientGroupings);

                // Each grouping type string is both the Name and the Text of its leaf. No Tag is
                // set, so the selection is identified by the node's name and its parent.
                foreach (string clientGroupingType in clientGroupingTypes)
                {
                    clientNode = new TreeNode();
                    clientNode.Name = clientGroupingType;
                    clientNode.Text = clientGroupingType;
                    tnClientGroupings.Nodes.Add(clientNode);
                }
            }

            // create configurator context node
            targetNode = new TreeNode();
            // The configurator context node goes under QuoteHeader. It sits beside the quote
            // client node, not inside it.
            targetNode.Name = NODENAME_CONFIGURATOR_CONTEXT;
            targetNode.Text = Strings.ConfiguratorContext;
            tvAvailableFields.Nodes["QuoteHeader"].Nodes.Add(targetNode);

            // The same variable now holds the second grouping list. Those groupings go under the
            // quote client node, after any pricing nodes would be, because the pricing nodes are
            // added later.
            clientGroupingTypes = _appObject.DataAccess.GetDistinctPKClientGroupingTypes();
            if (clientGroupingTypes.Count > 0)
            {
                var tnPKClientGroupings = new TreeNode();
                tnPKClientGroupings.Name = NODENAME_PKCLIENTGROUPINGS;
                tnPKClientGroupings.Text = NODETEXT_PKCLIENTGROUPINGS;
                quoteClientNode.Nodes.Add(tnPKClientGroupings);

                foreach (string clientGroupingType in clientGroupingTypes)
                {
                    clientNode = new TreeNode();
                    clientNode.Name = clientGroupingType;
                    clientNode.Text = clientGroupingType;
                    tnPKClientGroupings.Nodes.Add(clientNode);
                }
            }

            // Discount and promotion nodes appear only in simple rule mode, and only for pricing
            // rules.
            if (SourceRuleDefinition != null)
            {
                if (SourceRuleDefinition.RuleType == SimpleRuleTypes.Pricing)
                {
                    // create discount node
                    var tnPriceDiscounts = new TreeNode();
                    tnPriceDiscounts.Name = "PricingDiscounts";
                    tnPriceDiscounts.Text = NODETEXT_DISCOUNT;
                    quoteClientNode.Nodes.Add(tnPriceDiscounts);

                    // create promotion node
                    var tnPricePromotions = new TreeNode();
                    tnPricePromotions.Name = "PricingPromotions";
                    tnPricePromotions.Text = NODETEXT_PROMOTION;
                    quoteClientNode.Nodes.Add(tnPricePromotions);
                }
            }

            #endregion quote header

            #region action codes

            // Action codes are controlled by application configuration, not by a control option.
            // When they are visible, they appear for every rule type.
            if (_appObject.Config.ActionCodesVisible)
            {
                TreeNode tnActionCodes = new TreeNode() { Name = "ActionCodesGroup", Text = Strings.ActionCodes };
                tvAvailableFields.Nodes.Add(tnActionCodes);
                // The single action code leaf has no Tag and is found by its Name "ActionCode".
                TreeNode tnActionCode = new TreeNode() { Name = "ActionCode", Text = Strings.ActionCode };

                tnActionCodes.Nodes.Add(tnActionCode);
            }

            #endregion action codes

            #region detail drawings

            // Detail drawings is the last root node. Its Name comes from a class constant, and it
            // has no children.
            if (ShowDetailDrawings)
            {
                var tnDetail = new TreeNode();
                tnDetail.Name = NODENAME_DETAIL_DRAWINGS;
                tnDetail.Text = Strings.DetailDrawings;

                tvAvailableFields.Nodes.Add(tnDetail);
            }

            #endregion
        }
    }
}
