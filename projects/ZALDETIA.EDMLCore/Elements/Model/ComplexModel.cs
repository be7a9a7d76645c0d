/*
 * Holds a composite made of child model entries and the connections between them, saves and loads
 * it as EDML XML, and turns it into CodeDOM source. GenerateStandaloneScript emits one class for
 * each distinct child ModelID, then the composite's class from GenerateDeclaration, and prints
 * them all with the given provider. That class has a field and property per child and a
 * Recalculate method. The method prefixes child IDs, applies mirror, flip and rotation, and then
 * moves each connection's ModelB onto ModelA's point. With reduced-script parameters, those inline
 * blocks become calls to RecalculateChildModel and ConnectChildModels. The Models and
 * ModelConnections lists drive every one of these steps.
 */
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using WeltaRia.PKLibrary;
using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Xml;

namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// The two lists are exposed only through getters, so callers edit them in place rather than
    /// replacing them. Their order decides the order of the generated members, of the per-child
    /// recalculation blocks and of the connection blocks.
    /// </summary>
    public class ComplexModel : AModel
    {
        /// <summary>
        /// The same name is used twice. GenerateEDML writes it as the element tag, and LoadFromEDML
        /// requires it before reading any Models or ModelConnections section.
        /// </summary>
        public const string EDMLRootNodeName = "ComplexModel";

        /// <summary>
        /// Children in list order. This order sets the order of the generated fields and
        /// properties, of the entries in GetChildModels, of the per-child Recalculate blocks, of
        /// the drawing layers and of the bounds union.
        /// </summary>
        private List<ComplexModelChildModelDetail> oModels = new List<ComplexModelChildModelDetail>();
        /// <summary>
        /// Connections in list order. They are applied one after another in Recalculate. The first
        /// entry's ModelA and the last entry's ModelB choose the children returned by
        /// GetLeftMostChild and GetRightMostChild.
        /// </summary>
        private List<ModelToModelDetail> oModelConnections = new List<ModelToModelDetail>();
        
        /// <summary>
        /// A new composite starts with both lists empty, from the field initializers. Until
        /// children are added, GenerateDeclaration emits no child members, and the class carries
        /// the comment that GetChildModels was left out.
        /// </summary>
        public ComplexModel() : base()
        {
        }

        /// <summary>
        /// Returns the live list and not a copy. Copy and DeepCopy refill it with Clear and Add for
        /// that reason, so that other holders of the reference see the new contents.
        /// </summary>
        public List<ComplexModelChildModelDetail> Models
        {
            get { return oModels; }
        }
        /// <summary>
        /// Also the live list. Each entry names its two ends by ChildID, and GenerateDeclaration
        /// resolves those ends against Models.
        /// </summary>
        public List<ModelToModelDetail> ModelConnections
        {
            get { return oModelConnections; }
        }
        /// <summary>
        /// Passes null parameters. Null turns off both reduced mode and GetChildModels, so the
        /// output has the full inline code and a class comment in place of GetChildModels.
        /// </summary>
        [Obsolete]
        public override string GenerateStandaloneScript(CodeDomProvider SourceProvider)
        {
            return GenerateStandaloneScript(SourceProvider, null);
        }
        public override string GenerateStandaloneScript(CodeDomProvider SourceProvider, WeltaRia.ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeCompileUnit oUnit = new CodeCompileUnit();
            // Several names in the generated code are written as plain strings rather than
            // resolved types, such as AEDMLElement, PointD, ArrayList and
            // AAdvacnedDrawingParametric. They must therefore resolve through this namespace and
            // the imports added below when the output is compiled.
            CodeNamespace oNamespace = new CodeNamespace("WeltaRia.PKLibrary");
            oNamespace.Imports.Add(new CodeNamespaceImport("System"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.ComponentModel"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Data"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Collections"));
            oNamespace.Imports.Add(new CodeNamespaceImport("WeltaRia.PKLibrary"));
            oNamespace.Imports.Add(new CodeNamespaceImport("Microsoft.VisualBasic"));
            oNamespace.Imports.Add(new CodeNamespaceImport("WeltaRia"));
            oNamespace.Imports.Add(new CodeNamespaceImport("ZALDETIA"));
            // Records the ModelIDs already emitted. Contains is a linear search, so the check
            // costs one pass over the IDs seen so far for each child.
            List<string> oModelIDs = new List<string>();
            // One class declaration is emitted for each distinct ModelID, so several children
            // built from the same model share one generated type.
            foreach (ComplexModelChildModelDetail oChild in Models)
            {
                if (!oModelIDs.Contains(oChild.ModelID))
                {
                    // The declaration comes from the first child that carries each ModelID. For
                    // example, children Left (model M1), Right (M1) and Top (M2) emit M1 and M2
                    // only, and Right's Model is never asked for a declaration.
                    oNamespace.Types.Add(oChild.Model.GenerateDeclaration(ScriptGenerationParameters));
                    oModelIDs.Add(oChild.ModelID);
                }
            }
            // The composite's class is added after the child types. It refers to them by their
            // model IDs.
            oNamespace.Types.Add(GenerateDeclaration(ScriptGenerationParameters));
            // The namespace is added to the unit only after all of its types are in place.
            // Provider output follows the order in which the types were added.
            oUnit.Namespaces.Add(oNamespace);
            TextWriter oWriter = new StringWriter();
            CodeGeneratorOptions oOptions = new CodeGeneratorOptions();
            // "C" bracing puts each opening brace on its own line.
            oOptions.BracingStyle = "C";
            // The text goes to a StringWriter, so nothing is written to a file. The caller
            // receives the whole compile unit as one string.
            SourceProvider.GenerateCodeFromCompileUnit(oUnit, oWriter, oOptions);
            return oWriter.ToString();
        }
        /// <summary>
        /// Fixed for this class. Code that switches on ModelTypes tells a composite apart from
        /// other models through this value.
        /// </summary>
        public override ModelTypes Type
        {
            get
            {
                return ModelTypes.ComplexModel;
            }
        }
        /// <summary>
        /// Builds an empty ComplexModel and lets Copy fill it. The clone therefore shares its child
        /// detail and connection objects with this model.
        /// </summary>
        public override object Clone()
        {
            ComplexModel oReturnModel = new ComplexModel();
            oReturnModel.Copy(this);
            return oReturnModel;
        }
        /// <summary>
        /// Builds an empty ComplexModel and lets DeepCopy fill it. The clone gets its own child
        /// details and connections, made by their DeepClone.
        /// </summary>
        public override object DeepClone()
        {
            ComplexModel oReturnModel = new ComplexModel();
            oReturnModel.DeepCopy(this);
            return oReturnModel;
        }
        /// <summary>
        /// The cast comes after base.Copy has run. A source that is not a ComplexModel therefore
        /// throws InvalidCastException with the base part already copied into this object.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            ComplexModel oModel = (ComplexModel)SourceObject;
            // Clearing first makes the list equal to the source's instead of appending to it.
            // Copying the same source twice does not double the children.
            Models.Clear();
            foreach (ComplexModelChildModelDetail oInfo in oModel.Models)
            {
                // This is a shallow copy: both models share the same child detail objects and
                // connection objects. Use DeepCopy when they must be independent.
                Models.Add(oInfo);  
            }
            // Connections are replaced by the same clear-then-add rule. They keep referring to
            // children by ChildID, so they stay consistent with the shared child objects.
            ModelConnections.Clear();
            foreach (ModelToModelDetail oInfo in oModel.ModelConnections)
            {
                ModelConnections.Add(oInfo);
            }
        }
        /// <summary>
        /// Same order as Copy: the base part first, then the cast, then both lists are rebuilt. The
        /// lists hold the results of DeepClone rather than the source's objects.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            ComplexModel oModel = (ComplexModel)SourceObject;
            Models.Clear();
            foreach (ComplexModelChildModelDetail oInfo in oModel.Models)
            {
                // Each child and each connection is cloned, so editing the copy leaves the source
                // untouched.
                Models.Add((ComplexModelChildModelDetail)oInfo.DeepClone());
            }
            ModelConnections.Clear();
            foreach (ModelToModelDetail oInfo in oModel.ModelConnections)
            {
                ModelConnections.Add((ModelToModelDetail)oInfo.DeepClone());
            }
        }
        /// <summary>
        /// Expects the node written by GenerateEDML, that is the ComplexModel element nested under
        /// the base element. Both sections inside it are optional and may appear in either order.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            // The base data is read from the parent element, which GenerateEDML produces by
            // appending this node under the base element. A node without an element parent loads
            // only its own part.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }
            // Elements with any other name are ignored, and the lists are left as they were.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                // The foreach casts each child node to XmlElement. This node's children, and those
                // of each section below, must all be elements; a comment or text node throws
                // InvalidCastException.
                foreach (XmlElement oNode in SourceNode.ChildNodes)
                {
                    // Names other than Models and ModelConnections fall through the switch and are
                    // ignored. A repeated section clears the list again, so the last section of
                    // each name wins.
                    switch (oNode.Name)
                    {
                        case "Models":
                            // Each list is cleared only if its section exists, so a file without a
                            // Models section keeps the current children.
                            Models.Clear();
                            foreach (XmlElement oTMPNode in oNode.ChildNodes)
                            {
                                // A fresh detail is made for each child element, so the entries in
                                // the list never share state with one another.
                                ComplexModelChildModelDetail oTMPInfo = new ComplexModelChildModelDetail();
                                oTMPInfo.LoadFromEDML(oTMPNode);
                                if (oTMPInfo != null)
                                {
                                    // Loaded children take this model's scene, matching what
                                    // OnParentSceneChanged does later.
                                    oTMPInfo.ParentScene = ParentScene;
                                    Models.Add(oTMPInfo);
                                }
                            }
                            break;
                        // Connections are read on their own and are not linked to the loaded
                        // children objects. GenerateDeclaration later pairs them with children by
                        // comparing ChildID strings.
                        case "ModelConnections":
                            ModelConnections.Clear();
                            foreach (XmlElement oTMPNode in oNode.ChildNodes)
                            {
                                ModelToModelDetail oTMPInfo = new ModelToModelDetail();
                                oTMPInfo.LoadFromEDML(oTMPNode);
                                if (oTMPInfo != null)
                                {
                                    ModelConnections.Add(oTMPInfo);
                                }
                            }
                            break;
                    }
                }
            }
        }
        /// <summary>
        /// Lets the base class build its element first, then nests one ComplexModel element holding
        /// the two optional sections inside it, and returns the base element.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement oReturnValue = base.GenerateEDML(ParentDocument, ParentNode);
            XmlElement oModelNode = ParentDocument.CreateElement(EDMLRootNodeName);
            // Empty lists write no section. Loading such a node then leaves the lists untouched,
            // not cleared.
            if (Models.Count > 0)
            {
                // After this append, oModelNode.LastChild is the new Models element, so each
                // child's XML goes inside that section.
                oModelNode.AppendChild(ParentDocument.CreateElement("Models"));
                foreach (ComplexModelChildModelDetail oInfo in Models)
                {
                    // oModelNode is not attached yet at this point. oReturnValue.LastChild is
                    // therefore whatever the base call left last, and that node is what each child
                    // receives as its ParentNode.
                    oModelNode.LastChild.AppendChild(oInfo.GenerateEDML(ParentDocument, oReturnValue.LastChild));
                }
            }
            if (ModelConnections.Count > 0)
            {
                // The ModelConnections element becomes oModelNode.LastChild, so the loop below
                // fills that section and not the Models section.
                oModelNode.AppendChild(ParentDocument.CreateElement("ModelConnections"));
                foreach (ModelToModelDetail oInfo in ModelConnections)
                {
                    oModelNode.LastChild.AppendChild(oInfo.GenerateEDML(ParentDocument, oReturnValue.LastChild));
                }
            }
            // The ComplexModel node is appended last under the base element, which is the
            // structure LoadFromEDML expects when it reads its parent.
            oReturnValue.AppendChild(oModelNode);
            // The outer base element is returned and not the ComplexModel node. Callers place that
            // element, and LoadFromEDML is given the inner node.
            return oReturnValue;
        }
        /// <summary>
        /// Passes null parameters, which gives the full inline Recalculate code and no
        /// GetChildModels method.
        /// </summary>
        [Obsolete]
        public override CodeTypeDeclaration GenerateDeclaration()
        {
            return GenerateDeclaration(null);
        }
        /// <summary>
        /// Builds the composite's class in a fixed order. The order is: base type and constructor,
        /// one field and property per child, the optional GetChildModels, then Recalculate with
        /// per-child blocks followed by connection blocks. After that come the overrides outside
        /// reduced mode, and GetLeftMostChild and GetRightMostChild when the connections resolve.
        /// </summary>
        public override CodeTypeDeclaration GenerateDeclaration(WeltaRia.ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeTypeDeclaration oReturnValue = new CodeTypeDeclaration();
            oReturnValue.IsClass = true;
            // The generated class is named after this model's ID, so the ID must be a valid
            // identifier in the target language.
            oReturnValue.Name = ID;
            // InheritedType is read with Length, so it must not be null here.
            if (InheritedType.Length > 0)
            {
                // A base type that resolves to a loaded Type is added as that type. Otherwise the
                // name is kept as text and must resolve when the output is compiled.
                Type oInheritedType = CoreRoutines.GetTypeFromName(InheritedType);
                if (oInheritedType != null)
                {
                    oReturnValue.BaseTypes.Add(oInheritedType);
                }
                else
                {
                    oReturnValue.BaseTypes.Add(InheritedType);
                }
            }
            else
            {
                // Without an inherited type the class derives from AEDMLElement, given by name.
                oReturnValue.BaseTypes.Add("AEDMLElement");

            }
            // A public constructor with no parameters. Generated code elsewhere creates these
            // classes with a plain new and no arguments.
            CodeConstructor oConstructor = new CodeConstructor();
            oConstructor.Attributes = MemberAttributes.Public;
            // The extra true argument is passed only when no inherited type is given and reduced
            // mode is on. It targets the AEDMLElement base constructor.
            if (string.IsNullOrEmpty(InheritedType) && ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
            {
                oConstructor.BaseConstructorArgs.Add(new CodePrimitiveExpression(true));
            }
            oReturnValue.Members.Add(oConstructor);

            // iTmpCount is read only for the emptiness check. The list capacity below uses
            // Models.Count, which holds the same value.
            int iTmpCount = Models.Count;
            CodeMemberMethod oGetChildMethod = null;
            // GetChildModels is built only when there is at least one child. The list is pre-sized
            // to the child count.
            if (iTmpCount > 0)
            {
                oGetChildMethod = new CodeMemberMethod();
                oGetChildMethod.Name = "GetChildModels";
                // The method is marked override, so the generated class compiles only if its base
                // type declares an overridable GetChildModels with this return type.
                oGetChildMethod.Attributes = MemberAttributes.Override | MemberAttributes.Public;
                oGetChildMethod.ReturnType = new CodeTypeReference(typeof(List<IEDMLElement>));
                // Produces a local ReturnValue of type List<IEDMLElement>, created with the child
                // count as its capacity. For example, three children give a capacity of 3.
                oGetChildMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<IEDMLElement>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<IEDMLElement>), new CodePrimitiveExpression(Models.Count))));
            }

            foreach (ComplexModelChildModelDetail oInfo in Models)
            {
                CodeMemberField oField = new CodeMemberField();
                CodeMemberProperty oProperty = new CodeMemberProperty();
                // Each child becomes a private field "o" plus the ChildID, with a public property
                // named after the ChildID. Two children with the same ChildID would produce
                // duplicate members.
                string strFieldName = "o" + oInfo.ChildID;
                // For example, ChildID Left with Model.ID Beam becomes a private Beam oLeft = new
                // Beam() and a public Beam Left property with get and set.
                oField.Name = strFieldName;
                oField.Attributes = MemberAttributes.Private;
                
                // The child model's ID is used as a type name. It has to match the class name that
                // model's declaration emits, or the field type will not resolve.
                oField.Type = new CodeTypeReference(oInfo.Model.ID);
                // A family model with a default family type is created as that type. Otherwise the
                // child is created as its model's class.
                if (oInfo.Model.FamilyModel && oInfo.Model.DefaultFamilyType.Length > 0)
                {
                    // The created object is of the family type while the field is typed as the
                    // model's class. The family type must therefore be assignable to that class
                    // for the output to compile.
                    oField.InitExpression = new CodeObjectCreateExpression(oInfo.Model.DefaultFamilyType);

                }
                else
                {
                    oField.InitExpression = new CodeObjectCreateExpression(oField.Type);
                }
                oProperty.Name = oInfo.ChildID;
                oProperty.Attributes = MemberAttributes.Public;
                oProperty.Type = new CodeTypeReference(oInfo.Model.ID);
                oProperty.HasGet = true;
                // CodeArgumentReferenceExpression prints as the bare field name, so the getter
                // returns the field and the setter stores value into it.
                oProperty.GetStatements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression(oField.Name)));
                oProperty.HasSet = true;
                oProperty.SetStatements.Add(new CodeAssignStatement(new CodeArgumentReferenceExpression(oField.Name), new CodePropertySetValueReferenceExpression()));
                oReturnValue.Members.Add(oField);
                oReturnValue.Members.Add(oProperty);
                // oGetChildMethod is non-null here. The loop runs only when Models has at least
                // one entry, and that is the case in which the method was created. The field is
                // added, which holds the same object the property returns.
                oGetChildMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add", new CodeFieldReferenceExpression(new CodeThisReferenceExpression(),strFieldName)));


            }
            string strGetChildModelWarning = null;
            if (oGetChildMethod != null)
            {
                oGetChildMethod.Statements.Add(new CodeMethodReturnStatement(new CodeVariableReferenceExpression("ReturnValue")));
                // The method is attached only for parameter sets that allow it. Otherwise a
                // comment explaining why is placed on the class.
                if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForModelGetChildModelsFunction)
                {
                    oReturnValue.Members.Add(oGetChildMethod);
                }
                else
                {
                    // The warning ends up as a comment on the generated class. Readers of the
                    // output can see why the method is absent.
                    strGetChildModelWarning = "The GetChildModels function was not added for this complex model due to the standard PK version.";
                }
            }
            else
            {
                strGetChildModelWarning = "The GetChildModels function was not added for this complex model since there are no child simple models.";
            }
            if (!string.IsNullOrEmpty(strGetChildModelWarning))
            {
                oReturnValue.Comments.Add(new CodeCommentStatement(new CodeComment(strGetChildModelWarning)));
            }
             
            
            // The body statements are appended to the method that CoreRoutines returns. Everything
            // added below runs in the order it is added.
            CodeMemberMethod oRecalcMethod = CoreRoutines.GenerateRecalculateMethod();

            // For each child in list order, one of two things is added. In reduced mode a single
            // call is added. Otherwise a null-guarded rename block is added, followed by a mirror
            // and flip block if either flag is set and a rotation block if a usable angle exists.
            foreach (ComplexModelChildModelDetail oInfo in Models)
            {
                // In reduced mode, one RecalculateChildModel call replaces the whole inline block
                // that follows. The arguments are the child, its ID, mirror, flip, whether to
                // rotate, and the angle.
                if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
                {
                    bool boHasRotAngle = false;
                    string strError = "";
                    //Theres a good chance we wouldn't need to check the valid of the RotationalAngle here since a valid one should've never been applied. However, possible for the file to be hand built to have an invalid one I suppose.
                    if (oInfo.RotationalAngle != null && oInfo.RotationalAngle.IsElementValid(ref strError))
                    {
                        boHasRotAngle = true;
                        foreach (ModelToModelDetail oConnection in ModelConnections)
                        {
                            // A child that appears as ModelB in any connection gets its rotation
                            // applied when it is connected, around the connection point. Passing
                            // it here as well would rotate that child twice, so the angle is
                            // dropped and 0 is sent.
                            if (oConnection.ModelB != null && oConnection.ModelB.ChildID == oInfo.ChildID) //possible the rotation would've been incorporated into the connections since this is the child, in which case there wouldn't be a reason to include it.
                            {
                                boHasRotAngle = false;
                                break;
                            }
                        }
                    }
                    // A missing, invalid or dropped angle is sent as the literal 0, together with
                    // false in the flag argument before it.
                    CodeExpression oRotAngleExpress;
                    if (boHasRotAngle)
                    {
                        oRotAngleExpress = oInfo.RotationalAngle.GenerateExpression();
                    }
                    else
                    {
                        oRotAngleExpress = new CodePrimitiveExpression(0);
                    }
                    CodeExpression[] oArguments = new CodeExpression[] { 
                            new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oInfo.ChildID),
                            new CodePrimitiveExpression(oInfo.ChildID),
                            new CodePrimitiveExpression(oInfo.Mirror),
                            new CodePrimitiveExpression(oInfo.Flip),
                            new CodePrimitiveExpression(boHasRotAngle),
                            oRotAngleExpress
                        };
                    // The call is made on this, so the generated class must inherit a
                    // RecalculateChildModel that takes these six arguments.
                    oRecalcMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "RecalculateChildModel", oArguments));
                    // Reduced mode skips the inline rename, mirror and rotate code for this child.
                    continue;
                }
                // The generated code checks the child for null before each use, because the child
                // property has a public setter and can be set to null at runtime.
                CodeConditionStatement oStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oInfo.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                // The child's own Recalculate is called before its components and points are read.
                // The renaming and transforms after it therefore work on the child's state after
                // that call.
                oStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oInfo.ChildID), "Recalculate"));
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "GetEnumerator")));
                // An iteration statement with empty snippet init and increment prints as for (;
                // e.MoveNext(); ), which is a while loop over the enumerator. Every loop generated
                // below has this same shape.
                CodeIterationStatement oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                // Each component of the child gets the child ID and a space put in front of its
                // own ID, so components from different children (or from two children built from
                // the same model) keep distinct IDs inside the composite.
                oInnerLoopStatement.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "ID"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression((oInfo).ChildID + " "), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "ID"))));
                // For example, with ChildID Left, a component with ID Web becomes Left Web. Only
                // the ID is set on each component, so the collection being enumerated is not
                // changed by the loop.
                oStatement.TrueStatements.Add(oInnerLoopStatement);
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oBaseConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "BaseConnectionPoints"), "GetEnumerator")));
                // For example, with ChildID Left, a base point keyed P1 is stored under Left P1
                // with the same PointD value.
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewBasePoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));
                oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oBaseConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                // The new key is the child ID, a space, then the old key, which is the same
                // "ChildID PointID" form that the connection code below uses when it looks a point
                // up by name.
                oInnerLoopStatement.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewBasePoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression((oInfo).ChildID + " "), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oBaseConnectionPointEnumerator"), "Current"), "Key"))), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oBaseConnectionPointEnumerator"), "Current"), "Value")));
                oStatement.TrueStatements.Add(oInnerLoopStatement);
                // The child's base connection points are cleared only after every renamed entry
                // has been copied into oNewBasePoints, because the generated code cannot change a
                // dictionary while it is enumerating it.
                oStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "BaseConnectionPoints"), "Clear"));
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oNewBaseConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewBasePoints"), "GetEnumerator")));
                oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewBaseConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                // Add throws on a duplicate key, but none can arise here. Distinct old keys with
                // the same prefix give distinct new keys.
                oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "BaseConnectionPoints"), "Add", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewBaseConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewBaseConnectionPointEnumerator"), "Current"), "Value")));
                oStatement.TrueStatements.Add(oInnerLoopStatement);
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "GetEnumerator")));
                // Declared under the same names as in the base-point block. Both live in the
                // single null-check block for this child, so the names here differ from those
                // above (oNewPoints versus oNewBasePoints).
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));
                oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                // Connection points are renamed the same way as the base points, so the connection
                // lookups below, which build keys as "ChildID PointID", can find them. If this
                // renaming stopped, every connection lookup in the generated code would miss.
                oInnerLoopStatement.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression((oInfo).ChildID + " "), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key"))), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value")));
                oStatement.TrueStatements.Add(oInnerLoopStatement);
                // Cleared only after oNewPoints holds every renamed entry. The child's dictionary
                // is then refilled from it in the loop that follows.
                oStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "Clear"));
                oStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));
                oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "Add", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value")));
                oStatement.TrueStatements.Add(oInnerLoopStatement);
                // The whole rename block runs only when the child property is non-null at runtime.
                oRecalcMethod.Statements.Add(oStatement);
                // The mirror and flip block is produced only if at least one of the two flags is
                // set on the child detail.
                bool boMirrorConsolidation = false;
                if (oInfo.Mirror || oInfo.Flip)
                {
                    boMirrorConsolidation = true;
                }
                if (boMirrorConsolidation)
                {
                    // A condition of the constant true only wraps the statements in their own
                    // block. This lets each child's section declare oComponentEnumerator,
                    // oNewPoints and the other locals again under the same names without a clash.
                    CodeConditionStatement oMirrorFlipStatement = new CodeConditionStatement(new CodePrimitiveExpression(true));
                    // A new Matrix is the identity. Each Multiply below combines one reflection
                    // into it, and the two reflections act on separate axes, so their order does
                    // not change the result.
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oMirrorMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                    bool boMirrorConsolidationComponents = false;
                    if (oInfo.Mirror)
                    {
                        // The mirror matrix is a horizontal reflection, x' = -x + offset, where
                        // the offset is taken from the child's StartX and Width. The flip below is
                        // the vertical counterpart, y' = -y + StartY + Height / 2.
                        oMirrorFlipStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oMirrorMatrix"), "Multiply", new CodeObjectCreateExpression(typeof(Matrix), new CodePrimitiveExpression(-1), new CodePrimitiveExpression(0), new CodePrimitiveExpression(0), new CodePrimitiveExpression(1), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartX"), CodeBinaryOperatorType.Add, new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Width"), CodeBinaryOperatorType.Divide, new CodePrimitiveExpression(1))), new CodePrimitiveExpression(0))));
                    }
                    if (oInfo.Flip)
                    {
                        // For example, with StartY 0 and Height 10 the offset is 0 + 10 / 2 = 5,
                        // so y = 0 maps to 5 and y = 10 maps to -5.
                        oMirrorFlipStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oMirrorMatrix"), "Multiply", new CodeObjectCreateExpression(typeof(Matrix), new CodePrimitiveExpression(1), new CodePrimitiveExpression(0), new CodePrimitiveExpression(0), new CodePrimitiveExpression(-1), new CodePrimitiveExpression(0), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartY"), CodeBinaryOperatorType.Add, new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Height"), CodeBinaryOperatorType.Divide, new CodePrimitiveExpression(2))))));
                    }
                    // When mirror and flip are both set, false is passed to
                    // GetTransformedComponent. When only one of them is set, true is passed. The
                    // flag follows whether the transform contains exactly one reflection.
                    if (oInfo.Mirror && oInfo.Flip)
                    {
                        boMirrorConsolidationComponents = false;
                    }
                    else if (oInfo.Mirror || oInfo.Flip)
                    {
                        boMirrorConsolidationComponents = true;
                    }
                    // The transformed components are collected in oNewComponents first, and the
                    // child's list is refilled after Clear. The enumerator over Components is then
                    // never used while that list changes.
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "GetEnumerator")));
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // GetTransformedComponent's result is what gets stored, and the original
                    // components are discarded by the Clear below.
                    oInnerLoopStatement.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("oMirrorMatrix"), new CodePrimitiveExpression(boMirrorConsolidationComponents)))));
                    oMirrorFlipStatement.TrueStatements.Add(oInnerLoopStatement);
                    oMirrorFlipStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "Clear"));
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));
                    oMirrorFlipStatement.TrueStatements.Add(oInnerLoopStatement);
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "GetEnumerator")));
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // GeneratePointF is wrapped in a one-element array because
                    // Matrix.TransformPoints works on an array in place. Element 0 is read back as
                    // the transformed point.
                    oInnerLoopStatement.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(PointF[])), "oPoints", new CodeArrayCreateExpression(new CodeTypeReference(typeof(PointF[])), new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value"), "GeneratePointF"))));
                    oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oMirrorMatrix"), "TransformPoints", new CodeVariableReferenceExpression("oPoints")));
                    // The key is kept as it is, since it already carries the ChildID prefix from
                    // the rename block. PointD must have a constructor that takes a PointF for
                    // this line to compile.
                    oInnerLoopStatement.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key")), new CodeObjectCreateExpression("PointD", new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oPoints"), new CodePrimitiveExpression(0)))));
                    oMirrorFlipStatement.TrueStatements.Add(oInnerLoopStatement);
                    oMirrorFlipStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "Clear"));
                    oMirrorFlipStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "Add", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value")));
                    oMirrorFlipStatement.TrueStatements.Add(oInnerLoopStatement);
                    // The block is placed after the rename block of the same child, so it
                    // transforms points that are already prefixed.
                    oRecalcMethod.Statements.Add(oMirrorFlipStatement);
                }
                bool boRotationalConsolidation = false;
                string strRotAngleErrorMsg = "";
                // The angle must be present and pass its own validity check. Otherwise no rotation
                // block is produced for the child, even outside the connection rule below.
                if (oInfo.RotationalAngle != null && oInfo.RotationalAngle.IsElementValid(ref strRotAngleErrorMsg))
                {
                    boRotationalConsolidation = true;
                    // This is the same rule as in the reduced branch: a child that is ModelB of
                    // some connection is rotated later inside its connection transform, not here
                    // around its own start point.
                    foreach (ModelToModelDetail oConnection in ModelConnections)
                    {
                        if (oConnection.ModelB != null && oConnection.ModelB.ChildID == oInfo.ChildID)
                        {
                            boRotationalConsolidation = false;
                            break;
                        }
                    }
                }
                if (boRotationalConsolidation)
                {
                    // As with the mirror block, the constant-true condition only gives these
                    // repeated local names a scope of their own.
                    CodeConditionStatement oRotStatement = new CodeConditionStatement(new CodePrimitiveExpression(true));
                    // A fresh identity matrix is used, so this rotation is independent of any
                    // mirror or flip matrix built for the same child.
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oRotationMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                    // The child is rotated about its own StartX and StartY, not about its centre.
                    oRotStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oRotationMatrix"), "RotateAt", oInfo.RotationalAngle.GenerateExpression(), new CodeObjectCreateExpression(typeof(PointF), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartX"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartY"))));
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "GetEnumerator")));
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // The single-argument GetTransformedComponent overload is used here, with no
                    // reflection flag, because this matrix holds only a rotation.
                    oInnerLoopStatement.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("oRotationMatrix")))));
                    oRotStatement.TrueStatements.Add(oInnerLoopStatement);
                    oRotStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "Clear"));
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));
                    oRotStatement.TrueStatements.Add(oInnerLoopStatement);
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "GetEnumerator")));
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oInnerLoopStatement.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(PointF[])), "oPoints", new CodeArrayCreateExpression(new CodeTypeReference(typeof(PointF[])), new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value"), "GeneratePointF"))));
                    // Matrix angles are in degrees. For example, 90 about a start point of (0, 0)
                    // maps (10, 0) to (0, 10).
                    oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oRotationMatrix"), "TransformPoints", new CodeVariableReferenceExpression("oPoints")));
                    oInnerLoopStatement.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key")), new CodeObjectCreateExpression("PointD", new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oPoints"), new CodePrimitiveExpression(0)))));
                    oRotStatement.TrueStatements.Add(oInnerLoopStatement);
                    oRotStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "Clear"));
                    oRotStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));
                    oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints"), "Add", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value")));
                    oRotStatement.TrueStatements.Add(oInnerLoopStatement);
                    // Appended after the child's mirror and flip block, so a mirrored child is
                    // reflected first and then rotated.
                    oRecalcMethod.Statements.Add(oRotStatement);
                }
            }
            // Connections are emitted in list order, after all children have been renamed,
            // mirrored and rotated. A later connection therefore sees where earlier connections
            // have already moved their ModelB, which lets a chain of children be laid out one
            // after another.
            foreach (ModelToModelDetail oInfo in ModelConnections)
            {
                // A connection with any of its two ends or two connection points unset produces no
                // code at all.
                if (oInfo.ModelA != null && oInfo.ModelB != null && oInfo.ModelAConnectionPoint != null && oInfo.ModelBConnectionPoint != null)
                {
                    // find the child models
                    ComplexModelChildModelDetail oTheModelA = null;
                    ComplexModelChildModelDetail oTheModelB = null;
                    // Both ends are looked up by ChildID in one pass over the children. ModelA and
                    // ModelB may name the same child.
                    foreach (ComplexModelChildModelDetail oModelInfo in Models)
                    {
                        // Both IDs are compared against every child, with no early exit, so if two
                        // children share an ID, the last one in the list is used.
                        if (oInfo.ModelB.ChildID == oModelInfo.ChildID)
                        {
                            oTheModelB = oModelInfo;
                        }
                        if (oInfo.ModelA.ChildID == oModelInfo.ChildID)
                        {
                            oTheModelA = oModelInfo;
                        }
                    }
                    // A connection whose ends do not match any child is skipped silently, and no
                    // code is generated for it.
                    if (oTheModelA != null && oTheModelB != null)
                    {
                        // In reduced mode, the ConnectChildModels call takes the full "ChildID
                        // PointID" key of each end, whether to rotate B, and B's angle.
                        if (ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
                        {
                            bool boHasRotAngle = false;
                            string strError = "";
                            // No connection check is needed here, since this child is the
                            // connection's ModelB. Its angle is the one meant to be applied at the
                            // joint.
                            if (oTheModelB.RotationalAngle != null && oTheModelB.RotationalAngle.IsElementValid(ref strError))
                            {
                                boHasRotAngle = true;
                            }
                            CodeExpression oRotAngleExpress;
                            if (boHasRotAngle)
                            {
                                oRotAngleExpress = oTheModelB.RotationalAngle.GenerateExpression();
                            }
                            else
                            {
                                oRotAngleExpress = new CodePrimitiveExpression(0);
                            }
                            // For example, A child Left with point P2 and B child Right with point
                            // P1 give the keys Left P2 and Right P1. These match the renamed
                            // dictionary keys.
                            CodeExpression[] oArguments = new CodeExpression[] { 
                                    new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelA.ChildID),
                                    new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID),
                                    new CodePrimitiveExpression(oTheModelA.ChildID + " " + oInfo.ModelAConnectionPoint.ID),
                                    new CodePrimitiveExpression(oTheModelB.ChildID + " " + oInfo.ModelBConnectionPoint.ID),
                                    new CodePrimitiveExpression(boHasRotAngle),
                                    oRotAngleExpress
                                };
                            // The call is made on this, so the generated class must inherit a
                            // ConnectChildModels that takes these six arguments.
                            oRecalcMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "ConnectChildModels", oArguments));
                            // Reduced mode skips the inline translate and rotate code for this
                            // connection.
                            continue;
                        }
                        // don't attempt to merge things unless an actual model is present.
                        CodeConditionStatement oStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelA.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // Nested inside the check on A, so the connection code runs only when both
                        // child properties are non-null at runtime.
                        CodeConditionStatement oSecondStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // The four reads all use "ChildID PointID" keys. They depend on the
                        // renaming in the recalculation block above, which runs earlier in the
                        // same generated method because every child block is added before any
                        // connection block.
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSX", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelA.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oTheModelA.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oInfo.ModelAConnectionPoint.ID))), "X")));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEX", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oTheModelB.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oInfo.ModelBConnectionPoint.ID))), "X")));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSY", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelA.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oTheModelA.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oInfo.ModelAConnectionPoint.ID))), "Y")));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEY", new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "ConnectionPoints"), new CodeBinaryOperatorExpression(new CodePrimitiveExpression(oTheModelB.ChildID + " "), CodeBinaryOperatorType.Add, new CodePrimitiveExpression(oInfo.ModelBConnectionPoint.ID))), "Y")));
                        // The matrix starts as the identity. The translation and the optional
                        // rotation below are combined into it before it is applied to B.
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oConversionMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                        // The translation is the offset from B's connection point to A's point.
                        // For example, with A's point at (10, 5) and B's point at (2, 1), B moves
                        // by (8, 4), so B's point lands on A's.
                        oSecondStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "Translate", new CodeSnippetExpression("fSX - fEX"), new CodeSnippetExpression("fSY - fEY")));
                        string strRotErrorMessage = "";
                        // For example, with A's point at (10, 5), B's point at (2, 1) and 90
                        // degrees, B's point ends at (10, 5). B's point (3, 1) turns to (2, 2) and
                        // then moves to (10, 6).
                        if (oTheModelB != null && oTheModelB.RotationalAngle != null && oTheModelB.RotationalAngle.IsElementValid(ref strRotErrorMessage))
                        {
                            // The rotation is appended after the translation, and its pivot is B's
                            // connection point before the move (fEX, fEY). This rotates child B
                            // around the point it is joined at and then slides that point onto A's
                            // point.
                            oSecondStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "RotateAt", oTheModelB.RotationalAngle.GenerateExpression(), new CodeObjectCreateExpression(typeof(PointF), new CodeVariableReferenceExpression("fEX"), new CodeVariableReferenceExpression("fEY"))));
                        }
                        // Only child B's components and points are rewritten; child A is read and
                        // never moved. In a chain Left to Mid, Mid to Right, each later child is
                        // laid onto the one already placed.
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "Components"), "GetEnumerator")));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                        CodeIterationStatement oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oInnerLoopStatement.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("oConversionMatrix")))));
                        oSecondStatement.TrueStatements.Add(oInnerLoopStatement);
                        oSecondStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "Components"), "Clear"));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));
                        oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));
                        oSecondStatement.TrueStatements.Add(oInnerLoopStatement);
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "ConnectionPoints"), "GetEnumerator")));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Dictionary<string, PointD>), "oNewPoints", new CodeObjectCreateExpression(new CodeTypeReference(typeof(Dictionary<string, PointD>)))));
                        oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oInnerLoopStatement.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(PointF[])), "oPoints", new CodeArrayCreateExpression(new CodeTypeReference(typeof(PointF[])), new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Value"), "GeneratePointF"))));
                        oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oConversionMatrix"), "TransformPoints", new CodeVariableReferenceExpression("oPoints")));
                        // Keys stay in the prefixed form, so a later connection that uses B as its
                        // ModelA still finds its points.
                        oInnerLoopStatement.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oNewPoints"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oConnectionPointEnumerator"), "Current"), "Key")), new CodeObjectCreateExpression("PointD", new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("oPoints"), new CodePrimitiveExpression(0)))));
                        oSecondStatement.TrueStatements.Add(oInnerLoopStatement);
                        oSecondStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "ConnectionPoints"), "Clear"));
                        oSecondStatement.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<KeyValuePair<string, PointD>>), "oNewConnectionPointEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewPoints"), "GetEnumerator")));
                        oInnerLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        oInnerLoopStatement.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oTheModelB.ChildID), "ConnectionPoints"), "Add", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Key"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewConnectionPointEnumerator"), "Current"), "Value")));
                        oSecondStatement.TrueStatements.Add(oInnerLoopStatement);
                        oStatement.TrueStatements.Add(oSecondStatement);
                        // Added after all child blocks, which keeps the order that the four key
                        // lookups depend on.
                        oRecalcMethod.Statements.Add(oStatement);
                    }
                }
            }
            // The composite's own bounds are recomputed only after every child has been placed and
            // connected, and OnRecalculated is raised last.
            oRecalcMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "RecalcuatePropertiesFromComponents"));
            // The arguments are referenced by name. The output compiles only if the header from
            // GenerateRecalculateMethod declares parameters named RecalculationSource,
            // LastRecalculationSource and RecalculationDirection.
            oRecalcMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "OnRecalculated", new CodeArgumentReferenceExpression("RecalculationSource"), new CodeArgumentReferenceExpression("LastRecalculationSource"), new CodeArgumentReferenceExpression("RecalculationDirection")));

            // Recalculate is added in both modes; only its body differs between reduced and full
            // output.
            oReturnValue.Members.Add(oRecalcMethod);
            // The overrides for components, connection points, drawing layers, bounds and
            // translation are generated only when reduced mode is off. In reduced mode they are
            // left to the base class.
            if (ScriptGenerationParameters == null || !ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
            {
                // A null result from CoreRoutines skips this override, and the base class version
                // is kept.
                CodeMemberMethod oAllComponentsMethod = CoreRoutines.GenerateGetAllComponentsMethod();
                if (oAllComponentsMethod != null)
                {
                    oAllComponentsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                    // SourceMatrix is referenced as an argument, so the method header from
                    // CoreRoutines must declare a parameter with that name.
                    oAllComponentsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "GetEnumerator")));
                    CodeIterationStatement oComponentsLoopStatement = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    // The composite's own components are transformed by SourceMatrix, and then
                    // each child adds its own through its GetAllComponents.
                    oComponentsLoopStatement.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "Add", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeArgumentReferenceExpression("SourceMatrix")))));
                    oAllComponentsMethod.Statements.Add(oComponentsLoopStatement);
                    foreach (ComplexModelChildModelDetail oInfo in Models)
                    {
                        CodeConditionStatement oStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oInfo.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // The same SourceMatrix is handed to each child. A child that is itself a
                        // composite repeats this gathering for its own children.
                        oStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "GetAllComponents", new CodeArgumentReferenceExpression("SourceMatrix"))));
                        oAllComponentsMethod.Statements.Add(oStatement);
                    }
                    oAllComponentsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));
                    oReturnValue.Members.Add(oAllComponentsMethod);
                }

                // The result is a list of pairs rather than a dictionary, so duplicate keys
                // between the composite and its children do not throw here.
                CodeMemberMethod oConnectionPointsMethod = CoreRoutines.GenerateGetAllConnectionPointsMethod();
                if (oConnectionPointsMethod != null)
                {
                    oConnectionPointsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<KeyValuePair<string, PointD>>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<KeyValuePair<string, PointD>>))));
                    // The composite's own connection points come first in the list, and the
                    // children's renamed points follow.
                    foreach (AConnectionPoint oInfo in ConnectionPoints)
                    {
                        // The pre-statements and post-statements surround each point so that any
                        // locals its X and Y expressions need exist while the point is built.
                        oConnectionPointsMethod.Statements.AddRange(oInfo.Point.GeneratePreStatements());
                        // Each entry pairs the point's ID with a PointD built from the X and Y
                        // expressions of that point.
                        oConnectionPointsMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add", new CodeObjectCreateExpression(typeof(KeyValuePair<string, PointD>), new CodePrimitiveExpression(oInfo.ID), new CodeObjectCreateExpression("PointD", oInfo.Point.X.GenerateExpression(), oInfo.Point.Y.GenerateExpression()))));
                        oConnectionPointsMethod.Statements.AddRange(oInfo.Point.GeneratePostStatements());
                    }
                    foreach (ComplexModelChildModelDetail oInfo in Models)
                    {
                        CodeConditionStatement oStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oInfo.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        // AddRange enumerates the child's ConnectionPoints as key and value pairs.
                        // After Recalculate those keys carry the ChildID prefix.
                        oStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "ConnectionPoints")));
                        oConnectionPointsMethod.Statements.Add(oStatement);
                    }
                    oConnectionPointsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));
                    oReturnValue.Members.Add(oConnectionPointsMethod);
                }

                CodeMemberMethod oDrawMeLayersMethod = CoreRoutines.GenerateDrawMeLayersMethod();
                if (oDrawMeLayersMethod != null)
                {
                    // oALLayers is referenced as an argument, so the header from
                    // GenerateDrawMeLayersMethod must declare it. The base result seeds
                    // ReturnValue before the children add theirs.
                    oDrawMeLayersMethod.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference("ArrayList"), "ReturnValue", new CodeMethodInvokeExpression(new CodeBaseReferenceExpression(), "DrawMeLayers", new CodeArgumentReferenceExpression("oALLayers"))));
                    foreach (ComplexModelChildModelDetail oInfo in Models)
                    {
                        // The child layers are appended after the base layers, in child order.
                        // This loop has no null check, so a null child property throws in the
                        // generated code.
                        oDrawMeLayersMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "AddRange", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "DrawMeLayers", new CodeVariableReferenceExpression("oALLayers"))));
                    }
                    oDrawMeLayersMethod.Statements.Add(new CodeMethodReturnStatement(new CodeVariableReferenceExpression("ReturnValue")));
                    oReturnValue.Members.Add(oDrawMeLayersMethod);
                }

                CodeMemberMethod oComplexRecalcMethod = CoreRoutines.GenerateRecalculatePropertiesFromComponentsMethod();
                if (oComplexRecalcMethod != null)
                {
                    // The start values are seeded with double.MaxValue and the end values with
                    // double.MinValue, so the first child always replaces them. With no children,
                    // StartX and StartY stay at MaxValue and the width and height come out hugely
                    // negative.
                    oComplexRecalcMethod.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpStartX", new CodePrimitiveExpression(double.MaxValue)));
                    oComplexRecalcMethod.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpStartY", new CodePrimitiveExpression(double.MaxValue)));
                    oComplexRecalcMethod.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpEndX", new CodePrimitiveExpression(double.MinValue)));
                    oComplexRecalcMethod.Statements.Add(new CodeVariableDeclarationStatement(new CodeTypeReference(typeof(double)), "dTmpEndY", new CodePrimitiveExpression(double.MinValue)));
                    foreach (ComplexModelChildModelDetail oInfo in Models)
                    {
                        // Each child refreshes its own bounds first, so the union below reads
                        // up-to-date values.
                        oComplexRecalcMethod.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "RecalcuatePropertiesFromComponents"));
                        // Four independent checks widen the box. For example, a child with StartY
                        // 2 and Height 8 gives an end of 10, which replaces dTmpEndY if it is
                        // greater.
                        CodeConditionStatement oStartXStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartX"), CodeBinaryOperatorType.LessThan, new CodeVariableReferenceExpression("dTmpStartX")));
                        CodeConditionStatement oStartYStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartY"), CodeBinaryOperatorType.LessThan, new CodeVariableReferenceExpression("dTmpStartY")));
                        CodeConditionStatement oEndXStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartX"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Width")), CodeBinaryOperatorType.GreaterThan, new CodeVariableReferenceExpression("dTmpEndX")));
                        CodeConditionStatement oEndYStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartY"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Height")), CodeBinaryOperatorType.GreaterThan, new CodeVariableReferenceExpression("dTmpEndY")));
                        oStartXStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpStartX"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartX")));
                        oStartYStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpStartY"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartY")));
                        oEndXStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpEndX"), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartX"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Width"))));
                        oEndYStatement.TrueStatements.Add(new CodeAssignStatement(new CodeVariableReferenceExpression("dTmpEndY"), new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "StartY"), CodeBinaryOperatorType.Add, new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Height"))));
                        oComplexRecalcMethod.Statements.Add(oStartXStatement);
                        oComplexRecalcMethod.Statements.Add(oStartYStatement);
                        oComplexRecalcMethod.Statements.Add(oEndXStatement);
                        oComplexRecalcMethod.Statements.Add(oEndYStatement);
                    }
                    // Only the composite's own box is set here, from the union of the children.
                    // The composite's own components take no part in this calculation.
                    oComplexRecalcMethod.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "StartX"), new CodeVariableReferenceExpression("dTmpStartX")));
                    oComplexRecalcMethod.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "StartY"), new CodeVariableReferenceExpression("dTmpStartY")));
                    // The width and height are those of the union box. For example, children
                    // spanning x 0 to 10 and 5 to 30 give StartX 0 and Width 30.
                    oComplexRecalcMethod.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Width"), new CodeBinaryOperatorExpression(new CodeVariableReferenceExpression("dTmpEndX"), CodeBinaryOperatorType.Subtract, new CodeVariableReferenceExpression("dTmpStartX"))));
                    oComplexRecalcMethod.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Height"), new CodeBinaryOperatorExpression(new CodeVariableReferenceExpression("dTmpEndY"), CodeBinaryOperatorType.Subtract, new CodeVariableReferenceExpression("dTmpStartY"))));
                    oReturnValue.Members.Add(oComplexRecalcMethod);
                }

                CodeMemberMethod oTranslateOverrideMethod = CoreRoutines.GenerateTranslateOverrideMethod();
                if (oTranslateOverrideMethod != null)
                {
                    foreach (ComplexModelChildModelDetail oInfo in Models)
                    {
                        // Each non-null child is moved with the same ReferencePoint and
                        // DestinationPoint, which the method header from CoreRoutines must declare
                        // as parameters.
                        CodeConditionStatement oStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oInfo.ChildID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        oStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), (oInfo).ChildID), "Translate", new CodeArgumentReferenceExpression("ReferencePoint"), new CodeArgumentReferenceExpression("DestinationPoint")));
                        oTranslateOverrideMethod.Statements.Add(oStatement);
                    }
                    oReturnValue.Members.Add(oTranslateOverrideMethod);
                }
            }
            // The left-most child is taken as ModelA of the first connection, and the right-most
            // as ModelB of the last connection. Both are resolved with Matches against the
            // children list, and the last match wins.
            if (ModelConnections.Count > 0)
            {
                // Only the first and last entries are read. Connections in between play no part in
                // choosing the two end children.
                ComplexModelChildModelDetail oStartModel = ModelConnections[0].ModelA;
                ComplexModelChildModelDetail oEndModel = ModelConnections[ModelConnections.Count - 1].ModelB;
                if (oStartModel != null && oEndModel != null)
                {
                    ComplexModelChildModelDetail oStartChild = null;
                    ComplexModelChildModelDetail oEndChild = null;
                    foreach (ComplexModelChildModelDetail oInfo in Models)
                    {
                        if (oStartModel.Matches(oInfo))
                        {
                            oStartChild = oInfo;
                        }
                        if (oEndModel.Matches(oInfo))
                        {
                            oEndChild = oInfo;
                        }
                    }
                    // The two overrides are emitted only when both ends resolve to a child, so a
                    // composite without connections keeps the base versions.
                    if (oStartChild != null && oEndChild != null)
                    {
                        // Leftmost and rightmost child functions
                        CodeMemberMethod oGetLeftMostChildMethod = new CodeMemberMethod();
                        oGetLeftMostChildMethod.Name = "GetLeftMostChild";
                        oGetLeftMostChildMethod.Attributes = MemberAttributes.Public | MemberAttributes.Override;
                        // The return type is given by name and must resolve in the generated code,
                        // as it does in the base method being overridden.
                        oGetLeftMostChildMethod.ReturnType = new CodeTypeReference("AAdvacnedDrawingParametric");
                        // Returns the child property rather than the field. A runtime setter call
                        // on that property therefore changes what this method returns.
                        oGetLeftMostChildMethod.Statements.Add(new CodeMethodReturnStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oStartChild.ChildID)));
                        oReturnValue.Members.Add(oGetLeftMostChildMethod);

                        CodeMemberMethod oGetRightMostChildMethod = new CodeMemberMethod();
                        oGetRightMostChildMethod.Name = "GetRightMostChild";
                        oGetRightMostChildMethod.Attributes = MemberAttributes.Public | MemberAttributes.Override;
                        oGetRightMostChildMethod.ReturnType = new CodeTypeReference("AAdvacnedDrawingParametric");
                        // For a single connection the first and last entries are the same. The
                        // left child is then its ModelA and the right child its ModelB.
                        oGetRightMostChildMethod.Statements.Add(new CodeMethodReturnStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oEndChild.ChildID)));
                        oReturnValue.Members.Add(oGetRightMostChildMethod);
                    }
                }
            }
            // The caller receives a declaration and adds it to its own namespace, as
            // GenerateStandaloneScript does after the child types.
            return oReturnValue;
        }
        /// <summary>
        /// Children are given the new scene before the base handler runs, so anything the base
        /// handler raises already sees consistent children.
        /// </summary>
        protected override void OnParentSceneChanged()
        {
            // Every child detail gets the same scene as this model, which matches what
            // LoadFromEDML assigns to newly loaded children.
            foreach (ComplexModelChildModelDetail oDetail in Models)
            {
                oDetail.ParentScene = ParentScene;
            }
            base.OnParentSceneChanged();
        }
    }    
}
