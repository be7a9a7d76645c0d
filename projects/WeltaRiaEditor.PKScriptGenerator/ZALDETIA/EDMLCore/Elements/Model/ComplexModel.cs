/*
 * Keeps a list of child models and a list of connections between them, stores both as EDML XML,
 * and emits CodeDom source for a generated class. LoadFromEDML and GenerateEDML read and write
 * these lists under a ComplexModel element nested in the base element. Copy and DeepCopy refill
 * them from another instance. GenerateStandaloneScript declares each distinct child model class
 * once, then adds this model's class from GenerateDeclaration. That class gets a field and
 * property per child and a Recalculate method that places the children and applies the
 * connections, and ScriptGenerationParameters flags choose between short helper calls and longer
 * inline code.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZALDETIA.EDMLCore.Elements.Drawing;
using System.Xml;
using System.Drawing.Drawing2D;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using System.Drawing;
using WeltaRia.PKLibrary;
using ZALDETIA.Services;
using ZALDETIA.EDMLCore;
using System.IO;
using WeltaRiaEditor.PKScriptGenerator;

namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// The instance owns its two lists for its whole life. Copy, DeepCopy and LoadFromEDML clear
    /// and refill them in place rather than replacing them, so references obtained through Models
    /// or ModelConnections stay valid after those calls.
    /// </summary>
    public class ComplexModel : AModel
    {
        /// <summary>
        /// This hides the base constant, so code reading the name through AModel gets the base
        /// value instead.
        /// </summary>
        public new const string EDMLRootNodeName = "ComplexModel";

        /// <summary>
        /// The order of this list sets several things. It fixes the order of the generated fields
        /// and properties, of the per-child Recalculate blocks, and of the aggregated components,
        /// points and layers. Each entry's ChildID becomes member names in the generated class.
        /// </summary>
        private List<ComplexModelChildModelDetail> oModels = new List<ComplexModelChildModelDetail>();
        /// <summary>
        /// Each entry names ModelA, ModelB and a connection point on each. Generation matches both
        /// ends to Models entries by ChildID. The order of this list decides the order of
        /// connection steps in Recalculate and which children the left-most and right-most methods
        /// return.
        /// </summary>
        private List<ModelToModelDetail> oModelConnections = new List<ModelToModelDetail>();

        /// <summary>
        /// Creates a new Complex Model
        /// </summary>
        public ComplexModel()
            : base()
        {
          
        }

     
        /// <summary>
        /// Returns the live list, so callers that add or remove entries change this model directly.
        /// There is no setter, so the list object stays the one created with the instance.
        /// </summary>
        public List<ComplexModelChildModelDetail> Models
        {
            get
            {
                return oModels;
            }
        }

        /// <summary>
        /// Live list, like Models. Entries whose ends or connection points are null stay in the
        /// list but produce no generated code.
        /// </summary>
        public List<ModelToModelDetail> ModelConnections
        {
            get
            {
                return oModelConnections;
            }
        }

        /* Return a legacy EDML Tech string containing the code to regenerate this object */
        [Obsolete]
        public override string GenerateStandaloneScript(System.CodeDom.Compiler.CodeDomProvider SourceProvider)
        {
            // A null parameter set selects the legacy generation paths throughout
            // GenerateDeclaration.
            return GenerateStandaloneScript(SourceProvider, null);
        }
        
        /// <summary>
        /// Everything is built in memory: one compile unit and one namespace holding the child
        /// classes and then this class, rendered by SourceProvider. The output language therefore
        /// follows the provider passed in. The parameter set goes unchanged to every declaration,
        /// child ones included.
        /// </summary>
        public override string GenerateStandaloneScript(System.CodeDom.Compiler.CodeDomProvider SourceProvider, ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeCompileUnit oUnit = new CodeCompileUnit();
            // Every generated class goes into this fixed namespace, whatever namespace the editor
            // itself uses.
            CodeNamespace oNamespace = new CodeNamespace("WeltaRia.PKLibrary");
            // The generator writes types given through typeof fully qualified. Names passed as
            // plain strings, such as ArrayList or AEDMLElement, are written bare and resolve in
            // the output only through these imports.
            oNamespace.Imports.Add(new CodeNamespaceImport("System"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.ComponentModel"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Data"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Collections"));
            oNamespace.Imports.Add(new CodeNamespaceImport("WeltaRia.PKLibrary"));
            oNamespace.Imports.Add(new CodeNamespaceImport("Microsoft.VisualBasic"));
            oNamespace.Imports.Add(new CodeNamespaceImport("WeltaRia"));
            oNamespace.Imports.Add(new CodeNamespaceImport("ZALDETIA"));
           
            // Holds the ModelIDs already declared in this unit. For example, children with
            // ModelIDs Wall, Door, Wall yield two child classes, Wall then Door, in first-seen
            // order.
            List<string> oAddedModels = new List<string>();

            foreach (ComplexModelChildModelDetail oDetail in Models)
            {
                // Children that share a ModelID reuse one generated class. It is declared once
                // however many children use it.
                if (!oAddedModels.Contains(oDetail.ModelID))
                {
                    // GenerateDeclaration types each child's field and property as
                    // oDetail.Model.ID. The class declared here therefore has to carry that name
                    // for the generated source to compile.
                    oNamespace.Types.Add(oDetail.Model.GenerateDeclaration(ScriptGenerationParameters));
                    oAddedModels.Add(oDetail.ModelID);
                }
            }
            // Child model classes are declared before this class in the same namespace, so the
            // field and property types below resolve.
            oNamespace.Types.Add(GenerateDeclaration(ScriptGenerationParameters));

            // The compile unit holds only this one namespace, so every generated type shares its
            // imports.
            oUnit.Namespaces.Add(oNamespace);
            // The source goes to a StringWriter and comes back as one string; nothing is written
            // to disk here.
            TextWriter tWriter = new StringWriter();
            CodeGeneratorOptions oOptions = new CodeGeneratorOptions();
            oOptions.BracingStyle = "C";
            // BracingStyle "C" puts braces on their own lines. Only the layout changes, not the
            // meaning.
            SourceProvider.GenerateCodeFromCompileUnit(oUnit, tWriter, oOptions);
            return tWriter.ToString();
        }

        /// <summary>
        /// The value is fixed for every instance and does not depend on the contents of Models or
        /// ModelConnections.
        /// </summary>
        public override WeltaRiaEditor.EdmlModelTypes Type
        {
            get
            {
                return WeltaRiaEditor.EdmlModelTypes.ComplexModel;
            }
        }

        /// <summary>
        /// Creates a fresh instance and fills it through Copy. The clone has its own two lists, but
        /// those lists hold the same child detail and connection objects as this model.
        /// </summary>
        public override object Clone()
        {
            ComplexModel oReturn = new ComplexModel();
            oReturn.Copy(this);
            return oReturn;
        }

        /// <summary>
        /// Fills a fresh instance through DeepCopy, so edits to the clone's children or connections
        /// leave this model's entries unchanged.
        /// </summary>
        public override object DeepClone()
        {
            ComplexModel oReturn = new ComplexModel();
            oReturn.DeepCopy(this);
            return oReturn;
        }

        /// <summary>
        /// Base state is copied first, then each list is cleared and refilled. A repeated Copy
        /// therefore replaces the entries rather than appending to them.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            // Base state is copied before the cast below. A source of the wrong type has already
            // overwritten the base part when the exception is thrown.
            base.Copy(SourceObject);

            // SourceObject must be a ComplexModel, or the cast throws InvalidCastException.
            ComplexModel oModel = (ComplexModel)SourceObject;

            Models.Clear();
            foreach (ComplexModelChildModelDetail oChild in oModel.Models)
            {
                // The copy shares the same child detail and connection objects with the source.
                // Changing one affects the other; use DeepCopy for independent copies.
                Models.Add(oChild);
            }
            ModelConnections.Clear();
            foreach (ModelToModelDetail oConnection in oModel.ModelConnections)
            {
                ModelConnections.Add(oConnection);
            }

        }

        /// <summary>
        /// Follows the same order as Copy: base state, then Models, then ModelConnections, each
        /// list cleared before it is refilled.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            // Same cast rule as Copy. The base state above is already copied when a wrong source
            // type throws here.
            ComplexModel oModel = (ComplexModel)SourceObject;

            Models.Clear();
            foreach (ComplexModelChildModelDetail oChild in oModel.Models)
            {
                // Children and connections are cloned one by one, so the copy owns separate
                // instances.
                Models.Add((ComplexModelChildModelDetail)oChild.DeepClone());
            }
            ModelConnections.Clear();
            foreach (ModelToModelDetail oConnection in oModel.ModelConnections)
            {
                ModelConnections.Add((ModelToModelDetail)oConnection.DeepClone());
            }
        }

        /// <summary>
        /// SourceNode is the ComplexModel element itself, and the base part is read from its
        /// parent, which is the element GenerateEDML returns. If the parent is not an element, for
        /// example when SourceNode is the document root, base loading is skipped and only the lists
        /// are read.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
                       
            //load base elements
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                //find it in the parent
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            // A node with any other name is ignored, and the lists keep their previous contents.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                // foreach casts every child node to XmlElement. A comment or other non-element
                // node among the sections therefore throws InvalidCastException.
                foreach (XmlElement oChildNode in SourceNode.ChildNodes)
                {
                    // Section names compare case-sensitively. A section with any other name falls
                    // through the switch and is ignored.
                    switch (oChildNode.Name)
                    {
                        case "Models":
                            // A list is cleared only when its section is present. GenerateEDML
                            // leaves out empty sections, so loading into a reused object keeps
                            // stale entries.
                            Models.Clear();
                            foreach (XmlElement oModelNode in oChildNode.ChildNodes)
                            {
                                // Each entry element becomes a new detail that its own
                                // LoadFromEDML fills. Entries are added in document order, which
                                // later sets the generated member order.
                                ComplexModelChildModelDetail oDetail = new ComplexModelChildModelDetail();
                                oDetail.LoadFromEDML(oModelNode);
                                if (oDetail != null)
                                {
                                    // Loaded children take this model's current scene.
                                    // OnParentSceneChanged keeps them in step afterwards.
                                    oDetail.ParentScene = this.ParentScene;
                                    Models.Add(oDetail);
                                }
                            }
                            break;
                        case "ModelConnections":
                            ModelConnections.Clear();
                            foreach (XmlElement oConnectionNode in oChildNode.ChildNodes)
                            {
                                // Connections load the same way and keep document order. Unlike
                                // child models, they get no scene assignment.
                                ModelToModelDetail oDetail = new ModelToModelDetail();
                                oDetail.LoadFromEDML(oConnectionNode);
                                if (oDetail != null)
                                {
                                    ModelConnections.Add(oDetail);
                                }
                            }
                            break;
                    }

                }
            }
        }

        /// <summary>
        /// Returns the base element, not the ComplexModel element. The ComplexModel element is
        /// appended as the base element's last child, which is the nesting LoadFromEDML expects.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            // ParentNode is used only by this base call. The entries written below receive
            // oModelElement.LastChild as their parent node instead.
            XmlElement oModelElement = base.GenerateEDML(ParentDocument, ParentNode);
            // The ComplexModel element is nested inside the element the base class produces,
            // matching how LoadFromEDML reads the parent.
            XmlElement oRoot = ParentDocument.CreateElement(EDMLRootNodeName);

            //models
            if (Models.Count > 0)
            {
                // Right after this append, oRoot.LastChild is the new Models element, so each
                // child entry below goes into it.
                oRoot.AppendChild(ParentDocument.CreateElement("Models"));
                foreach (ComplexModelChildModelDetail oModel in Models)
                {
                    // Each child entry builds its own element, and that element is appended into
                    // the Models section in list order.
                    oRoot.LastChild.AppendChild(oModel.GenerateEDML(ParentDocument, oModelElement.LastChild));
                }

            }

            //model connections
            if (ModelConnections.Count > 0)
            {
                // This section is appended after Models, so oRoot.LastChild now points at the
                // ModelConnections element for the entries below.
                oRoot.AppendChild(ParentDocument.CreateElement("ModelConnections"));
                foreach (ModelToModelDetail oConnection in ModelConnections)
                {
                    oRoot.LastChild.AppendChild(oConnection.GenerateEDML(ParentDocument, oModelElement.LastChild));
                }

            }

            // The ComplexModel element is appended after the children are built, so
            // oModelElement.LastChild in the calls above still refers to the base's last child.
            oModelElement.AppendChild(oRoot);

            return oModelElement;
        }

        /// <summary>
        /// Parameterless form for callers that have no parameter set. When children exist, the
        /// generated class also carries the type comment explaining that GetChildModels was left
        /// out.
        /// </summary>
        [Obsolete]
        public override CodeTypeDeclaration GenerateDeclaration()
        {
            // A null parameter set means the legacy paths are used and GetChildModels is never
            // emitted.
            return GenerateDeclaration(null);
        }

        /// <summary>
        /// Builds the CodeDom class for this model, named by its ID. Members are added in a fixed
        /// order: constructor, one field and property per child, GetChildModels if emitted,
        /// Recalculate, the aggregate methods on the non-reduced path, and then the left/right
        /// child methods. Generated code reaches children only through the field and property named
        /// from ChildID, so each ChildID must be a valid identifier.
        /// </summary>
        public override CodeTypeDeclaration GenerateDeclaration(ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeTypeDeclaration type = new CodeTypeDeclaration();
            type.IsClass = true;
            // The class name is the model ID. A containing complex model uses the same name as the
            // field type for this model.
            type.Name = this.ID;
            // Length is read directly, so InheritedType must not be null. An empty string selects
            // the AEDMLElement base.
            if (InheritedType.Length > 0)
            {
                // If the name resolves to a runtime Type, the real type is used. Otherwise the
                // name is emitted as text and must resolve when the generated code is compiled.
                Type t = CoreRoutines.GetTypeFromName(InheritedType);
                if (t != null)
                {
                    // A resolved Type is written fully qualified, so the generated file needs no
                    // import for it.
                    type.BaseTypes.Add(t);
                }
                else
                {
                    //Assume attribute
                    type.BaseTypes.Add(InheritedType);
                }

            }
            else //set base type to #aeedmlelement
            {
                // Written by name only, so it resolves through the namespace imports added in
                // GenerateStandaloneScript.
                type.BaseTypes.Add("AEDMLElement");
            }

            /* CREATE BASE CLASS */
            CodeConstructor oConstructor = new CodeConstructor();

            // Public and parameterless. Without the reduction argument it has neither base
            // arguments nor statements.
            oConstructor.Attributes = MemberAttributes.Public;
            // The base constructor gets the argument true only for the reduced script form with no
            // InheritedType. A custom base type is assumed not to take this argument.
            if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction && string.IsNullOrEmpty(InheritedType))
                oConstructor.BaseConstructorArgs.Add(new CodePrimitiveExpression(true));
            // The constructor is added in every case, before any child member.
            type.Members.Add(oConstructor);

            /* GET CHILD MODELS */
            /* generate list chunck */
            CodeMemberMethod oChildFunction = null;
            if (Models.Count > 0)
            {
                // Built only when there are children. With none, oChildFunction stays null and the
                // per-child loop below skips the list code.
                oChildFunction = new CodeMemberMethod();
                oChildFunction.Name = "GetChildModels";
                oChildFunction.Attributes = MemberAttributes.Public | MemberAttributes.Override;
                // Declared as an override, so the generated base class must offer a matching
                // virtual GetChildModels for the output to compile.
                oChildFunction.ReturnType = new CodeTypeReference(typeof(List<WeltaRia.PKLibrary.IEDMLElement>));
                // The list is pre-sized to Models.Count, since exactly one Add per child follows.
                oChildFunction.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<WeltaRia.PKLibrary.IEDMLElement>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<WeltaRia.PKLibrary.IEDMLElement>), new CodePrimitiveExpression(Models.Count))));
            }

            /* Models */
            foreach (ComplexModelChildModelDetail oDetail in Models)
            {
                /* generate local object  and get() */
                CodeMemberField oMemberObject = new CodeMemberField();
                CodeMemberProperty oProperty = new CodeMemberProperty();

                // The private field is named "o" plus ChildID and the public property is named
                // ChildID itself. Two children sharing a ChildID would produce duplicate members.
                string sLocalObjectName = "o" + oDetail.ChildID;

                oMemberObject.Name = sLocalObjectName;
                oMemberObject.Attributes = MemberAttributes.Private;
                // The field type is the child model's ID, which is the class name
                // GenerateStandaloneScript declares for that model.
                oMemberObject.Type = new CodeTypeReference(oDetail.Model.ID);

                // A family model with a default family type creates that type. It is still stored
                // in a field typed as the model's own ID.
                if (oDetail.Model.FamilyModel && oDetail.Model.DefaultFamilyType.Length > 0)
                {
                    // The created type is written as plain text and is not checked here. In the
                    // generated code it must be assignable to the field's type.
                    oMemberObject.InitExpression = new CodeObjectCreateExpression(oDetail.Model.DefaultFamilyType);
                }
                else
                {
                    // The field initializer creates the child when the generated object is built,
                    // so every child starts non-null.
                    oMemberObject.InitExpression = new CodeObjectCreateExpression(oMemberObject.Type);
                }

                // The property takes the bare ChildID. Recalculate, ConnectChildModels arguments
                // and the aggregate methods reach the child as this.ChildID.
                oProperty.Name = oDetail.ChildID;
                oProperty.Attributes = MemberAttributes.Public;
                oProperty.Type = new CodeTypeReference(oDetail.Model.ID);

                oProperty.HasGet = true;
                // CodeArgumentReferenceExpression renders as a bare name, which resolves to the
                // private field in the generated code.
                oProperty.GetStatements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression(oMemberObject.Name)));

                oProperty.HasSet = true;
                // The setter stores whatever it is given, null included. This is why the
                // Recalculate and aggregate code checks each child for null.
                oProperty.SetStatements.Add(new CodeAssignStatement(new CodeArgumentReferenceExpression(oMemberObject.Name), new CodePropertySetValueReferenceExpression()));


                // Field and property are added as a pair for each child, in Models order.
                type.Members.Add(oMemberObject);
                type.Members.Add(oProperty);

                /* generate list chunck */
                if (oChildFunction != null)
                {
                    // The list is filled from the private field, not the property. For children
                    // Door then Frame, ReturnValue holds oDoor then oFrame.
                    oChildFunction.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add", new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), sLocalObjectName))));
                }
            }
            /* add return statement */
            string sWarningForCpmplexChildrenInit = null;
            if (oChildFunction != null)
            {
                // Added after all child Add statements, so the return is the method's last
                // statement.
                oChildFunction.Statements.Add(new CodeMethodReturnStatement(new CodeVariableReferenceExpression("ReturnValue")));
                // GetChildModels is emitted only when parameters are given and
                // ValidVersionForModelGetChildModelsFunction is set. Otherwise the generated class
                // gets an explanatory comment instead.
                if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForModelGetChildModelsFunction)
                    type.Members.Add(oChildFunction);
                else
                    sWarningForCpmplexChildrenInit = "The GetChildModels function was not added for this complex model due to the standard PK version.";
            }
            else
            {
                //Missed a trick with this - if the complex had no child simple models, it would not ever have a Child Model List.
                sWarningForCpmplexChildrenInit = "The GetChildModels function was not added for this complex model since there are no child simple models.";
            }

            // The warning is placed as a type comment so it appears in the generated source above
            // the class.
            if (!string.IsNullOrEmpty(sWarningForCpmplexChildrenInit))
                type.Comments.Add(new CodeCommentStatement(new CodeComment(sWarningForCpmplexChildrenInit, false)));

            /* RecalculateModel */
            CodeMemberMethod oRecalculateFunction = CoreRoutines.GenerateRecalculateMethod();

            // Recalculate is built in two passes. The first adds one block per child in Models
            // order; the second adds one per connection in ModelConnections order; the bounds
            // refresh and OnRecalculated come last. Children are therefore renamed, mirrored and
            // rotated before any connection moves them.
            foreach (ComplexModelChildModelDetail oDetail in Models)
            {
                // Reduced path: one RecalculateChildModel call per child replaces the long inline
                // block of the else branch.
                if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
                {
                    // recalcAngle starts false, so a child with no valid angle passes false and
                    // the literal 0.
                    bool recalcAngle = false;
                    string sTemp = "";
                    CodeExpression rotationalAngleExpressionToGenerate;

                    // A child's own rotation is passed only if its angle is valid and it is never
                    // ModelB in any connection. A child that is ModelB gets its angle applied in
                    // the ConnectChildModels call instead. If both places applied it, that child
                    // would be rotated twice.
                    if (oDetail.RotationalAngle != null && oDetail.RotationalAngle.IsElementValid(ref sTemp))
                    {
                        // We are are going to add all rotational angles. Put each modeltomodel connection into check - if we find a connection with that model as child B, set framed = false.
                        recalcAngle = true;
                        // For example, take connections Wall→Door and Door→Handle where all three
                        // angles are valid. Door and Handle are each ModelB, so only Wall passes
                        // true and its own angle. Door and Handle pass false and 0.
                        foreach (ModelToModelDetail oConnection in ModelConnections)
                        {
                            // Ends are compared by ChildID string, not by object identity, so a
                            // connection still matches a child after the details were copied.
                            if (oConnection.ModelB != null && oConnection.ModelB.ChildID == oDetail.ChildID)
                            {
                                recalcAngle = false;
                                break;
                            }
                        }
                    }

                    // generate below expression and add it
                    if (recalcAngle)
                        rotationalAngleExpressionToGenerate = oDetail.RotationalAngle.GenerateExpression();
                    else
                        rotationalAngleExpressionToGenerate = new CodePrimitiveExpression(0);


                    // The argument order must match RecalculateChildModel: child instance, child
                    // name, mirror, flip, whether to rotate, then the angle. When no rotation
                    // applies, the angle is the literal 0.
                    CodeExpression[] parameters = new CodeExpression[]
                {
                    new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID),
                    new CodePrimitiveExpression(oDetail.ChildID),
                    new CodePrimitiveExpression(oDetail.Mirror),
                    new CodePrimitiveExpression(oDetail.Flip),
                    new CodePrimitiveExpression(recalcAngle),
                    rotationalAngleExpressionToGenerate
                };
                    // Calls are added in Models order. Mirror and flip are literals fixed when the
                    // code is generated, not read at run time.
                    oRecalculateFunction.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "RecalculateChildModel", parameters));
                }
                else
                {
                    /* support for PK 17 2015 and under */
                    CodeConditionStatement oModelChildObjectIsNull = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));

                    // Legacy path: the child recalculates itself first. Its component IDs and
                    // point keys then get the ChildID and a space as a prefix, so names stay
                    // distinct within this model.
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Recalculate"));

                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "GetEnumerator")));

                    // The for loop has empty init and increment snippets, so it runs as a while
                    // over MoveNext. This pattern is used because CodeDom has no foreach
                    // construct.
                    CodeIterationStatement oEnumerateComponents = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // For example, with ChildID Door, a component whose ID is Hinge becomes Door
                    // Hinge.
                    oEnumerateComponents.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "ID"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oDetail.ChildID + " "), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "ID"))));

                    oModelChildObjectIsNull.TrueStatements.Add(oEnumerateComponents);

                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oBaseConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "BaseConnectionPoints"), "GetEnumerator")));
                    // The prefixed points go into a new dictionary, and the child's dictionary is
                    // then cleared and refilled. A dictionary cannot have keys added or removed
                    // while it is being enumerated, so the rename cannot happen in place.
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewBasePoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));

                    CodeIterationStatement oEnumerateBasePoints = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oBaseConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // Only the keys gain the prefix; each point value is carried over unchanged.
                    oEnumerateBasePoints.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewBasePoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oDetail.ChildID + " "), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oBaseConnectionPointEnumerator"), "Current"), "Key"))), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oBaseConnectionPointEnumerator"), "Current"), "Value")));

                    oModelChildObjectIsNull.TrueStatements.Add(oEnumerateBasePoints);
                    // The clear comes after the enumeration has finished, so the enumerator is
                    // never used on a changed dictionary.
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "BaseConnectionPoints"), "Clear"));
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oNewBaseConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewBasePoints"), "GetEnumerator")));

                    CodeIterationStatement oReassignBasePoints = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewBaseConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oReassignBasePoints.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "BaseConnectionPoints"), "Add", new CodeExpression[] { new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewBaseConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewBaseConnectionPointEnumerator"), "Current"), "Value") }));

                    oModelChildObjectIsNull.TrueStatements.Add(oReassignBasePoints);

                    //points
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "GetEnumerator")));
                    // ConnectionPoints get the same prefix. The legacy connection blocks look
                    // points up by ChildID, a space and the point ID, so this renaming must run
                    // before them, which the two-pass order ensures.
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));

                    CodeIterationStatement oEnumerateConnectionPoints = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oEnumerateConnectionPoints.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oDetail.ChildID + " "), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key"))), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value")));

                    oModelChildObjectIsNull.TrueStatements.Add(oEnumerateConnectionPoints);
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "Clear"));
                    oModelChildObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));

                    CodeIterationStatement oReassignPoints = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oReassignPoints.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "Add", new CodeExpression[] { new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value") }));


                    oModelChildObjectIsNull.TrueStatements.Add(oReassignPoints);

                    // The rename block sits inside the child's null check, so a child set to null
                    // is skipped instead of dereferenced.
                    oRecalculateFunction.Statements.Add(oModelChildObjectIsNull);

                    bool bMirrorOrFlip = false;

                    // Matrix code is emitted only when mirror, flip or both are set. Otherwise
                    // this child gets no reflection block.
                    if (oDetail.Mirror || oDetail.Flip)
                        bMirrorOrFlip = true;

                    if (bMirrorOrFlip)
                    {
                        // An always-true if serves only as a block scope. Sibling blocks can then
                        // each declare oComponentEnumerator, oNewPoints and similar names without
                        // clashing in the generated method.
                        CodeConditionStatement oMirrorAndFlip = new CodeConditionStatement(new CodePrimitiveExpression(true));

                        // Starts as the identity matrix. Each Multiply below composes one
                        // reflection into it.
                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oMirrorMatrix", new CodeObjectCreateExpression(typeof(Matrix))));

                        bool bIsMirrored = false;

                        if (oDetail.Mirror)
                        {
                            // The elements -1, 0, 0, 1 negate x and keep y, and the x offset comes
                            // from the child's StartX and Width. With an offset of 20, a point at
                            // x 5 maps to x 15 and keeps its y.
                            oMirrorAndFlip.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oMirrorMatrix"), "Multiply", new CodeExpression[] { new CodeObjectCreateExpression(
                            typeof(Matrix), new CodePrimitiveExpression(-1), new CodePrimitiveExpression(0), new CodePrimitiveExpression(0), new CodePrimitiveExpression(1), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartX"), CodeBinaryOperatorType.Add, new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Width"), CodeBinaryOperatorType.Divide, new CodePrimitiveExpression(1))),
                            new CodePrimitiveExpression(0)) }));
                        }
                        if (oDetail.Flip)
                        {
                            // The elements 1, 0, 0, -1 keep x and negate y, and the y offset comes
                            // from StartY and Height. With an offset of 10, a point at y 3 maps to
                            // y 7.
                            oMirrorAndFlip.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oMirrorMatrix"), "Multiply", new CodeExpression[] { new CodeObjectCreateExpression(
                            typeof(Matrix), new CodePrimitiveExpression(1), new CodePrimitiveExpression(0), new CodePrimitiveExpression(0), new CodePrimitiveExpression(-1), new CodePrimitiveExpression(0), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartY"), CodeBinaryOperatorType.Add, new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Height"), CodeBinaryOperatorType.Divide, new CodePrimitiveExpression(2))))
                        }));
                        }

                        // Mirror and flip together equal a half-turn, which keeps orientation, so
                        // components are not told they are mirrored. Exactly one of the two
                        // reverses handedness, so the flag is true.
                        if (oDetail.Mirror && oDetail.Flip)
                        {
                            bIsMirrored = false;
                        }
                        else if (oDetail.Mirror || oDetail.Flip)
                        {
                            bIsMirrored = true;
                        }



                        // Components are transformed into a new list, then the child's list is
                        // cleared and refilled. The child keeps its own list object.
                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "GetEnumerator")));
                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));

                        CodeIterationStatement oEnumerate = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        // bIsMirrored is written into the generated source as a literal when the
                        // code is generated.
                        oEnumerate.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeExpression[] { new CodeArgumentReferenceExpression("oMirrorMatrix"), new CodePrimitiveExpression(bIsMirrored) }))));

                        oMirrorAndFlip.TrueStatements.Add(oEnumerate);

                        oMirrorAndFlip.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "Clear"));

                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));

                        CodeIterationStatement oReassign = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        // The child's Components list is refilled in the same order the
                        // transformed components were produced.
                        oReassign.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));

                        oMirrorAndFlip.TrueStatements.Add(oReassign);

                        // Connection points are reflected with the same matrix, so they stay
                        // attached to the reflected components.
                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "GetEnumerator")));
                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));

                        CodeIterationStatement oEnumeratePointStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        // Matrix.TransformPoints works only on arrays, so each single point is
                        // wrapped in a one-element array and read back from index 0.
                        oEnumeratePointStatement.Statements.Add(new CodeVariableDeclarationStatement(typeof(PointF[]), "oPoints", new CodeArrayCreateExpression(typeof(PointF[]), new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value"), "GeneratePointF"))));
                        // TransformPoints writes the result back into oPoints, which is then read
                        // at index 0.
                        oEnumeratePointStatement.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oMirrorMatrix"), "TransformPoints", new CodeVariableReferenceExpression("oPoints")));
                        // Each point is stored back under its own key. The keys are not prefixed
                        // again here, because the rename block earlier already did that.
                        oEnumeratePointStatement.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key")), new CodeObjectCreateExpression("PointD", new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oPoints"), new CodePrimitiveExpression(0)))));

                        oMirrorAndFlip.TrueStatements.Add(oEnumeratePointStatement);

                        // Cleared only after the enumeration over the old points is complete.
                        oMirrorAndFlip.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "Clear"));
                        oMirrorAndFlip.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));

                        CodeIterationStatement oReassignPoint = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oReassignPoint.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "Add", new CodeExpression[] { new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value") }));

                        oMirrorAndFlip.TrueStatements.Add(oReassignPoint);

                        // Added after the rename block of the same child, so the point keys
                        // already carry the prefix when they are reflected.
                        oRecalculateFunction.Statements.Add(oMirrorAndFlip);
                    }

                    bool bRotateAble = false;

                    string sError = "";


                    // This uses the same rule as the reduced path: a child that is ModelB of any
                    // connection is not rotated here. Its angle is handled by the connection
                    // transform instead.
                    if (oDetail.RotationalAngle != null && oDetail.RotationalAngle.IsElementValid(ref sError))
                    {
                        //We are are going to add all rotational angles. Put each modeltomodel connection into check - if we find a connection with that model as child B, set framed = false.
                        bRotateAble = true;

                        // The scan stops at the first connection that names this child as ModelB.
                        foreach (ModelToModelDetail oConnection in ModelConnections)
                        {
                            if (oConnection.ModelB != null && oConnection.ModelB.ChildID == oDetail.ChildID)
                            {
                                bRotateAble = false;
                                break;
                            }
                        }
                    }

                    if (bRotateAble)
                    {
                        // Always-true condition used as a scope, as in the mirror block, so the
                        // same local names can be declared again.
                        CodeConditionStatement oRotationStatement = new CodeConditionStatement(new CodePrimitiveExpression(true)); ;

                        // A fresh matrix for each child, so rotations of different children never
                        // combine.
                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oRotationMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                        // The rotation is about the child's StartX/StartY corner, not its centre.
                        oRotationStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oRotationMatrix"), "RotateAt", new CodeExpression[] { oDetail.RotationalAngle.GenerateExpression(), new CodeObjectCreateExpression(typeof(PointF), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartX"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartY")) }));

                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "GetEnumerator")));
                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));

                        CodeIterationStatement oEnumerate = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        // Here GetTransformedComponent receives only the matrix, with no mirrored
                        // flag.
                        oEnumerate.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("oRotationMatrix")))));

                        oRotationStatement.TrueStatements.Add(oEnumerate);

                        oRotationStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "Clear"));

                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));

                        CodeIterationStatement oReassign = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oReassign.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));

                        oRotationStatement.TrueStatements.Add(oReassign);

                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "GetEnumerator")));
                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));

                        CodeIterationStatement oEnumeratePleaseDateTMe = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        // Each point gets the same rotation as the components, so the points stay
                        // attached to the rotated geometry.
                        oEnumeratePleaseDateTMe.Statements.Add(new CodeVariableDeclarationStatement(typeof(PointF[]), "oPoints", new CodeArrayCreateExpression(typeof(PointF[]), new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value"), "GeneratePointF"))));
                        oEnumeratePleaseDateTMe.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oRotationMatrix"), "TransformPoints", new CodeVariableReferenceExpression("oPoints")));
                        oEnumeratePleaseDateTMe.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key")), new CodeObjectCreateExpression("PointD", new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oPoints"), new CodePrimitiveExpression(0)))));

                        oRotationStatement.TrueStatements.Add(oEnumeratePleaseDateTMe);

                        oRotationStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "Clear"));
                        oRotationStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));

                        CodeIterationStatement oReassignPoint = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oReassignPoint.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints"), "Add", new CodeExpression[] { new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value") }));

                        oRotationStatement.TrueStatements.Add(oReassignPoint);

                        // Within one child the generated order is rename, then mirror or flip,
                        // then rotation. A child that is both mirrored and rotated is therefore
                        // reflected first.
                        oRecalculateFunction.Statements.Add(oRotationStatement);
                    }

                }
            }

            //Apply transforms
            foreach (ModelToModelDetail oDetail in ModelConnections)
            {
                // A connection with any missing end or connection point produces no code at all.
                if ((oDetail.ModelA != null) && (oDetail.ModelB != null) && (oDetail.ModelAConnectionPoint != null) && (oDetail.ModelBConnectionPoint != null))
                {
                    // The base child, ModelA, stays in place. The connecting child, ModelB, is
                    // moved onto it.
                    ComplexModelChildModelDetail oBaseModel = null;
                    ComplexModelChildModelDetail oConnectingModel = null;
                    //Get the models
                    foreach (ComplexModelChildModelDetail oModelDetail in Models)
                    {
                        // Both ends are looked up in one pass over Models. If several entries
                        // share a ChildID, the last match wins.
                        if (oDetail.ModelB.ChildID == oModelDetail.ChildID)
                        {
                            oConnectingModel = oModelDetail;
                        }
                        if (oDetail.ModelA.ChildID == oModelDetail.ChildID)
                        {
                            oBaseModel = oModelDetail;
                        }
                    }
                    // Both ChildIDs must match a child in Models. If either does not, the
                    // connection is skipped without any notice.
                    if ((oBaseModel != null) && oConnectingModel != null)
                    {
                        // Reduced path: one ConnectChildModels call per connection replaces the
                        // inline translate and rotate code.
                        if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
                        {
                            // recalcAngle stays false when the connecting model has no valid
                            // angle, and ConnectChildModels then gets false and 0.
                            bool recalcAngle = false;
                            string sTemp = "";
                            CodeExpression rotationalAngleExpressionToGenerate;

                            // On the reduced path, the connecting model's valid angle is always
                            // passed, whatever other connections exist.
                            if (oConnectingModel.RotationalAngle != null && oConnectingModel.RotationalAngle.IsElementValid(ref sTemp))
                            {
                                // Any modeltomodel connection is our ticket to trigger recalculating the angle
                                recalcAngle = true;
                            }

                            // generate below expression and add it
                            if (recalcAngle)
                                rotationalAngleExpressionToGenerate = oConnectingModel.RotationalAngle.GenerateExpression();
                            else
                                rotationalAngleExpressionToGenerate = new CodePrimitiveExpression(0);


                            // The point names are ChildID plus a space plus the point ID. These
                            // must match the prefix that RecalculateChildModel or the legacy
                            // renaming gives to the keys.
                            CodeExpression[] parameters = new CodeExpression[]
                {
                    new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oBaseModel.ChildID),
                    new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID),
                    new CodePrimitiveExpression(oBaseModel.ChildID + " " + oDetail.ModelAConnectionPoint.ID),
                    new CodePrimitiveExpression(oConnectingModel.ChildID + " " + oDetail.ModelBConnectionPoint.ID),
                    new CodePrimitiveExpression(recalcAngle),
                    rotationalAngleExpressionToGenerate
                };
                            
                            // Calls run in ModelConnections order, so a later connection sees
                            // children already moved by earlier ones. For Wall→Door then
                            // Door→Handle, Door is placed on Wall before Handle is placed on
                            // Door's new point.
                            oRecalculateFunction.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "ConnectChildModels", parameters));
                        }
                        else
                        {
                            /* support for PK 17 2015 and earlier. Do not support rotational angle */
                            CodeConditionStatement oModelChildObjectIsNull = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oBaseModel.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                            // Legacy path: the outer check is on the base child and the inner
                            // check on the connecting child. Nothing moves unless both are
                            // non-null.
                            CodeConditionStatement oConnectedObjectIsNull = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));

                            //move points               
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSX", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oBaseModel.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oBaseModel.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oDetail.ModelAConnectionPoint.ID))), "X")));

                            // fSX and fSY hold the base point, and fEX and fEY hold the connecting
                            // point. Each is read from its child's ConnectionPoints by its
                            // prefixed key.
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEX", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oConnectingModel.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oDetail.ModelBConnectionPoint.ID))), "X")));
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSY", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oBaseModel.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oBaseModel.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oDetail.ModelAConnectionPoint.ID))), "Y")));

                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEY", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oConnectingModel.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oDetail.ModelBConnectionPoint.ID))), "Y")));


                            // A fresh identity matrix for each connection. It always gets the
                            // translation, and gets the rotation when the angle is valid.
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oConversionMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                            // The translation moves the connecting point onto the base point. For
                            // example, base (10,5) and connecting (4,2) give an offset of (6,3).
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "Translate", new CodeSnippetExpression("fSX - fEX"), new CodeSnippetExpression("fSY - fEY")));


                            string sError = "";

                            // Rotation is included only for a valid angle. Without it, the legacy
                            // connection is a pure translation.
                            if (oConnectingModel != null && oConnectingModel.RotationalAngle != null && oConnectingModel.RotationalAngle.IsElementValid(ref sError))
                            {
                                // Matrix operations prepend by default, so points are rotated
                                // about the connecting point's original position first and then
                                // translated. Changing the MatrixOrder would change where the
                                // child ends up.
                                oConnectedObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "RotateAt", new CodeExpression[] { oConnectingModel.RotationalAngle.GenerateExpression(), new CodeObjectCreateExpression(typeof(PointF), new CodeVariableReferenceExpression("fEX"), new CodeVariableReferenceExpression("fEY")) }));
                            }

                            // Only the connecting child's components and points are transformed;
                            // the base child is left unchanged.
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "Components"), "GetEnumerator")));
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));

                            CodeIterationStatement oEnumerate = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                            // Same clear-and-refill pattern as the child blocks: transform into a
                            // new list, clear the child's list, then add the new items back.
                            oEnumerate.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("oConversionMatrix")))));

                            oConnectedObjectIsNull.TrueStatements.Add(oEnumerate);

                            oConnectedObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "Components"), "Clear"));

                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));

                            CodeIterationStatement oReassign = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                            oReassign.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));

                            oConnectedObjectIsNull.TrueStatements.Add(oReassign);

                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "ConnectionPoints"), "GetEnumerator")));
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));

                            CodeIterationStatement oEnumeratePoints = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                            oEnumeratePoints.Statements.Add(new CodeVariableDeclarationStatement(typeof(PointF[]), "oPoints", new CodeArrayCreateExpression(typeof(PointF[]), new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value"), "GeneratePointF"))));
                            // The rotation is about the connecting point itself, so that point
                            // still lands exactly on the base point. With base (10,5) and
                            // connecting (4,2), the rotation leaves (4,2) in place and the
                            // translation moves it to (10,5).
                            oEnumeratePoints.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConversionMatrix"), "TransformPoints", new CodeVariableReferenceExpression("oPoints")));
                            oEnumeratePoints.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key")), new CodeObjectCreateExpression("PointD", new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oPoints"), new CodePrimitiveExpression(0)))));

                            oConnectedObjectIsNull.TrueStatements.Add(oEnumeratePoints);
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "ConnectionPoints"), "Clear"));
                            oConnectedObjectIsNull.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<System.Collections.Generic.KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));

                            CodeIterationStatement oReassignPoint = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                            oReassignPoint.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oConnectingModel.ChildID), "ConnectionPoints"), "Add", new CodeExpression[] { new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value") }));

                            oConnectedObjectIsNull.TrueStatements.Add(oReassignPoint);

                            oModelChildObjectIsNull.TrueStatements.Add(oConnectedObjectIsNull);
                            // The base child's null check wraps the whole connection block before
                            // it is added to Recalculate.
                            oRecalculateFunction.Statements.Add(oModelChildObjectIsNull);
                        }
                        
                    }
                }
            }
            /* recalculate properties from components */
            oRecalculateFunction.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "RecalcuatePropertiesFromComponents"));
            // Runs after every child and connection step and after the bounds refresh above.
            // RecalculationSource, LastRecalculationSource and RecalculationDirection are written
            // as bare names, so they must be parameters of the method that
            // GenerateRecalculateMethod creates.
            oRecalculateFunction.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "OnRecalculated", new CodeExpression[] { new CodeArgumentReferenceExpression("RecalculationSource"), new CodeArgumentReferenceExpression("LastRecalculationSource"), new CodeArgumentReferenceExpression("RecalculationDirection") }));
            // Recalculate is added after GetChildModels and before any aggregate method.
            type.Members.Add(oRecalculateFunction);

            /* if older than, 2015, please encapsulate code in rev check */
            if (ScriptGenerationParameters == null || !ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
            {
                /* Generate ALL Components */
                CodeMemberMethod oGetAllComponentsFunction = CoreRoutines.GenerateGetAllComponentsMethod();

                // A null from CoreRoutines means this method is left out of the class. The same
                // check guards each aggregate method below.
                if (oGetAllComponentsFunction != null)
                {
                    oGetAllComponentsFunction.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                    oGetAllComponentsFunction.Statements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "GetEnumerator")));

                    CodeIterationStatement oEnumerateComponents1 = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // The model's own components come first, transformed by SourceMatrix. Each
                    // non-null child's full component list is appended after them, in Models
                    // order.
                    oEnumerateComponents1.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("SourceMatrix")))));

                    oGetAllComponentsFunction.Statements.Add(oEnumerateComponents1);

                    foreach (ComplexModelChildModelDetail oDetail in Models)
                    {
                        // Children set to null are skipped, so their components are missing from
                        // the result instead of causing an exception.
                        CodeConditionStatement oModelChildObjectIsNull = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // Each child receives the same SourceMatrix, and its whole result is
                        // appended.
                        oModelChildObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "GetAllComponents", new CodeExpression[] { new CodeArgumentReferenceExpression("SourceMatrix") })));
                        oGetAllComponentsFunction.Statements.Add(oModelChildObjectIsNull);
                    }

                    oGetAllComponentsFunction.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                    type.Members.Add(oGetAllComponentsFunction);
                }

                /* Generate ALL Connection Points */
                CodeMemberMethod oGetAllConnectionPointsFunction = CoreRoutines.GenerateGetAllConnectionPointsMethod();

                if (oGetAllConnectionPointsFunction != null)
                {
                    // A list of pairs rather than a dictionary, so a key that appears in two
                    // sources is kept twice instead of throwing.
                    oGetAllConnectionPointsFunction.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<System.Collections.Generic.KeyValuePair<string, PointD>>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<System.Collections.Generic.KeyValuePair<string, PointD>>))));

                    // The model's own connection points are listed before all child points. Any
                    // pre and post statements needed by a point expression wrap its Add call.
                    foreach (AConnectionPoint oPoint in ConnectionPoints)
                    {
                        oGetAllConnectionPointsFunction.Statements.AddRange(oPoint.Point.GeneratePreStatements());
                        // The model's own points are listed under their plain ID. After a legacy
                        // Recalculate, child points carry the ChildID prefix.
                        oGetAllConnectionPointsFunction.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add", new CodeObjectCreateExpression(typeof(System.Collections.Generic.KeyValuePair<string, PointD>), new CodePrimitiveExpression(oPoint.ID), new CodeObjectCreateExpression("PointD", oPoint.Point.X.GenerateExpression(), oPoint.Point.Y.GenerateExpression())))));
                        oGetAllConnectionPointsFunction.Statements.AddRange(oPoint.Point.GeneratePostStatements());
                    }

                    foreach (ComplexModelChildModelDetail oDetail in Models)
                    {
                        CodeConditionStatement oModelChildObjectIsNull = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // Appends the child's ConnectionPoints pairs directly, in Models order,
                        // skipping null children.
                        oModelChildObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "ConnectionPoints")));
                        oGetAllConnectionPointsFunction.Statements.Add(oModelChildObjectIsNull);
                    }

                    oGetAllConnectionPointsFunction.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                    type.Members.Add(oGetAllConnectionPointsFunction);
                }


                /* Generate ALL ADVvancedDrawings */
                CodeMemberMethod oGetAllDrawMeLayersFunction = CoreRoutines.GenerateDrawMeLayersMethod();

                if (oGetAllDrawMeLayersFunction != null)
                {
                    // The result starts from the base class layers, and each child's layers are
                    // appended in Models order.
                    oGetAllDrawMeLayersFunction.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference("ArrayList"), "ReturnValue", new CodeMethodInvokeExpression(new CodeBaseReferenceExpression(), "DrawMeLayers", new CodeArgumentReferenceExpression("oALLayers"))));

                    // oALLayers is the generated method's parameter. It is passed unchanged to the
                    // base call and to each child.
                    foreach (ComplexModelChildModelDetail oDetail in Models)
                    {
                        oGetAllDrawMeLayersFunction.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "AddRange", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "DrawMeLayers", new CodeVariableReferenceExpression("oALLayers"))));
                    }

                    oGetAllDrawMeLayersFunction.Statements.Add(new CodeMethodReturnStatement(new CodeVariableReferenceExpression("ReturnValue")));

                    type.Members.Add(oGetAllDrawMeLayersFunction);
                }

                /* Recalculate from components */
                CodeMemberMethod oRecalculateDimensions = CoreRoutines.GenerateRecalculatePropertiesFromComponentsMethod();

                if (oRecalculateDimensions != null)
                {
                    // The bounds are seeded with extreme values so the first child always replaces
                    // them. With no children they stay at those seeds.
                    oRecalculateDimensions.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpStartX", new CodePrimitiveExpression(double.MaxValue)));
                    oRecalculateDimensions.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpStartY", new CodePrimitiveExpression(double.MaxValue)));
                    oRecalculateDimensions.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpEndX", new CodePrimitiveExpression(double.MinValue)));
                    oRecalculateDimensions.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpEndY", new CodePrimitiveExpression(double.MinValue)));

                    foreach (ComplexModelChildModelDetail oDetail in Models)
                    {
                        // Each child recomputes its own bounds first, so the comparisons below
                        // read current StartX/StartY/Width/Height values.
                        oRecalculateDimensions.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "RecalcuatePropertiesFromComponents"));
                        // Four separate conditions per child update each bound on its own. A child
                        // with StartY 4 and Height 6 has an end of 10, which replaces dTmpEndY
                        // only if it is larger.
                        CodeConditionStatement oAssignStartX = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartX"), CodeBinaryOperatorType.LessThan, new CodeVariableReferenceExpression("dTmpStartX")), new CodeStatement[0]);
                        CodeConditionStatement oAssignStartY = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartY"), CodeBinaryOperatorType.LessThan, new CodeVariableReferenceExpression("dTmpStartY")), new CodeStatement[0]);
                        // The end edge is StartX plus Width, compared against the largest end seen
                        // so far.
                        CodeConditionStatement oAssignEndX = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartX"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Width")), CodeBinaryOperatorType.GreaterThan, new CodeVariableReferenceExpression("dTmpEndX")), new CodeStatement[0]);
                        CodeConditionStatement oAssignEndY = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartY"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Height")), CodeBinaryOperatorType.GreaterThan, new CodeVariableReferenceExpression("dTmpEndY")), new CodeStatement[0]);

                        oAssignStartX.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpStartX"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartX")));
                        oAssignStartY.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpStartY"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartY")));
                        oAssignEndX.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpEndX"), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartX"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Width"))));
                        oAssignEndY.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpEndY"), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "StartY"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Height"))));

                        oRecalculateDimensions.Statements.Add(oAssignStartX);
                        oRecalculateDimensions.Statements.Add(oAssignStartY);
                        oRecalculateDimensions.Statements.Add(oAssignEndX);
                        oRecalculateDimensions.Statements.Add(oAssignEndY);
                    }

                    // The results are written to this model's own properties only after every
                    // child has been compared.
                    oRecalculateDimensions.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "StartX"), new CodeVariableReferenceExpression("dTmpStartX")));
                    oRecalculateDimensions.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "StartY"), new CodeVariableReferenceExpression("dTmpStartY")));
                    // Width and Height are the span from the smallest start to the largest end
                    // across all children. For example, children spanning x 0–10 and 5–30 give
                    // StartX 0 and Width 30.
                    oRecalculateDimensions.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Width"), new CodeBinaryOperatorExpression(new CodeVariableReferenceExpression("dTmpEndX"), CodeBinaryOperatorType.Subtract, new CodeVariableReferenceExpression("dTmpStartX"))));
                    oRecalculateDimensions.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Height"), new CodeBinaryOperatorExpression(new CodeVariableReferenceExpression("dTmpEndY"), CodeBinaryOperatorType.Subtract, new CodeVariableReferenceExpression("dTmpStartY"))));

                    type.Members.Add(oRecalculateDimensions);
                }

                /* Translate */
                CodeMemberMethod oTranslateFunction = CoreRoutines.GenerateTranslateOverrideMethod();
                if (oTranslateFunction != null)
                {
                    foreach (ComplexModelChildModelDetail oDetail in Models)
                    {
                        // ReferencePoint and DestinationPoint are written as bare names, so they
                        // must be the parameters of the method that
                        // GenerateTranslateOverrideMethod creates.
                        CodeConditionStatement oModelChildObjectIsNull = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // The translation is forwarded to every non-null child. The children carry
                        // the geometry, so moving them moves the whole model.
                        oModelChildObjectIsNull.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oDetail.ChildID), "Translate", new CodeArgumentReferenceExpression("ReferencePoint"), new CodeArgumentReferenceExpression("DestinationPoint")));
                        oTranslateFunction.Statements.Add(oModelChildObjectIsNull);
                    }

                    // Added only on the non-reduced path, like the other aggregate methods in this
                    // block.
                    type.Members.Add(oTranslateFunction);
                }
            }
            /* family attributes */
            if (ModelConnections.Count > 0)
            {
                // Left comes from ModelA of the first connection and right from ModelB of the last
                // connection, in list order. Reordering ModelConnections changes which children are reported.
                ComplexModelChildModelDetail oFirstModel = ModelConnections[0].ModelA;
                // Only the first and last connections are read; connections in between do not
                // affect the result.
                ComplexModelChildModelDetail oLastModel = ModelConnections[ModelConnections.Count - 1].ModelB;
                // If either end of those two connections is null, neither method is emitted.
                if (oFirstModel != null && oLastModel != null)
                {
                    ComplexModelChildModelDetail oLeft = null;
                    ComplexModelChildModelDetail oRight = null;
                    foreach (ComplexModelChildModelDetail oDetail in Models)
                    {
                        // Each end is checked against every child with Matches, so the last child
                        // in Models that matches wins.
                        if (oFirstModel.Matches(oDetail))
                        {
                            oLeft = oDetail;
                        }
                        if (oLastModel.Matches(oDetail))
                        {
                            oRight = oDetail;
                        }
                    }
                    // The two methods are emitted only when both ends match a child through
                    // Matches. Otherwise neither is emitted.
                    if (oLeft != null && oRight != null)
                    {
                        CodeMemberMethod oLeftModel = new CodeMemberMethod();
                        oLeftModel.Name = "GetLeftMostChild";
                        oLeftModel.Attributes = MemberAttributes.Public | MemberAttributes.Override;
                        // Both methods return the child's property under this return type name,
                        // which is written as text. The child classes must convert to it for the
                        // generated code to compile.
                        oLeftModel.ReturnType = new CodeTypeReference("AAdvacnedDrawingParametric");
                        oLeftModel.Statements.Add(new CodeMethodReturnStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oLeft.ChildID)));
                        type.Members.Add(oLeftModel);

                        CodeMemberMethod oRightModel = new CodeMemberMethod();
                        oRightModel.Name = "GetRightMostChild";
                        oRightModel.Attributes = MemberAttributes.Public | MemberAttributes.Override;
                        oRightModel.ReturnType = new CodeTypeReference("AAdvacnedDrawingParametric");
                        oRightModel.Statements.Add(new CodeMethodReturnStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oRight.ChildID)));
                        type.Members.Add(oRightModel);
                    }
                }
            }
            // The declaration is returned without being attached to a namespace;
            // GenerateStandaloneScript adds it to one.
            return type;
        }

        /// <summary>
        /// Only entries in Models receive the new scene here; connections are left as they are.
        /// </summary>
        protected override void OnParentSceneChanged()
        {
            // Children get the new scene before the base handles the change, so base handlers see
            // consistent children.
            foreach (ComplexModelChildModelDetail oChild in Models)
            {
                oChild.ParentScene = ParentScene;
            }
            base.OnParentSceneChanged();
        }
    }
}
