using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Xml;

using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Model;


namespace ZALDETIA.EDMLCore.Elements.Scene
{
    /// <summary>
    /// Abstract scene class.
    /// </summary>
    public abstract class AScene : AEDMLElement
    {
        /// <summary>
        /// The scene root node name is private, unlike the other element classes, so it is used
        /// only inside this class.
        /// </summary>
        private const string EDMLRootNodeName = "Scene";

        /// <summary>
        /// Creates a <see cref="ZALDETIA.EDMLCore.Elements.Scene.AScene"/> object from an EDML node.
        /// </summary>
        /// <param name="SourceNode">The source EDML node to create the object from.</param>
        /// <returns>A new scene.</returns>
        /// <exception cref="System.Exception">Thrown if the input XML file is incomplete or invalid.</exception>
        public static AScene GetFromEDML(XmlElement SourceNode)
        {
            AScene Target = null;
            // The result stays null when the node name does not match, when the Type attribute is
            // missing, or when the type parses to an unhandled scene type. Parse and load errors
            // are wrapped in a general Exception.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute TypeNode = SourceNode.GetAttributeNode("Type");
                if (TypeNode != null)
                {
                    try
                    {
                        SceneTypes SceneType = (SceneTypes)Enum.Parse(typeof(SceneTypes), TypeNode.Value);
                        switch (SceneType)
                        {
                            case SceneTypes.GenericScene:
                                Target = new GenericScene();
                                Target.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                        }
                    }
                    catch (Exception err)
                    {
                        throw new Exception("Error occured while parsing XML document", err);
                    }
                }
            }
            return Target;
        }

        #region Constructors & Variables
        /// <summary>
        /// The lists are created once and never replaced, so the handlers attached in the
        /// constructor stay in effect for the life of the scene.
        /// </summary>
        private BindingList<SimpleModel> oModels = new BindingList<SimpleModel>();
        private BindingList<ComplexModel> oComplexModels = new BindingList<ComplexModel>();

        /// <summary>
        /// Initializes a new scene.
        /// </summary>
        public AScene()
            : base()
        {
            // Adding a model to either list sets its ParentScene to this scene. Removing a model
            // does not clear ParentScene.
            oModels.ListChanged += new ListChangedEventHandler(oModels_ListChanged);
            oComplexModels.ListChanged += new ListChangedEventHandler(oComplexModels_ListChanged);
        }
        #endregion Constructors & Variables


        #region Child Objects

        /// <summary>
        /// Gets the list of models.
        /// </summary>
        /// <returns>The list of models.</returns>
        public BindingList<SimpleModel> Models
        {
            get
            {
                return this.oModels;
            }
        }

        /// <summary>
        /// Gets the list of complex models.
        /// </summary>
        /// <returns>The list of complex models.</returns>
        public BindingList<ComplexModel> ComplexModels
        {
            get
            {
                return this.oComplexModels;
            }
        }
        #endregion Child Objects


        #region Virtual Mutator & Accessors

        /// <summary>
        /// Gets the type of scene this class represents.
        /// </summary>
        public virtual SceneTypes Type
        {
            get
            {
                return SceneTypes.NotSpecified;
            }
        }
        #endregion Virtual Mutator & Accessors


        #region Inheritable Mutator Based Public Functions

        /// <summary>
        /// Creates the script needed to run this scene in memory.
        /// </summary>
        /// <param name="SourceProvider">Used to specify the programming language to write the script in.</param>
        /// <returns>The generated script.</returns>
        [Obsolete]
        public virtual string GenerateStandaloneScript(CodeDomProvider SourceProvider)
        {
            return GenerateStandaloneScript(SourceProvider, null);
        }

        /// <summary>
        /// Creates the script needed to run this scene in memory.
        /// </summary>
        /// <param name="SourceProvider">Used to specify the programming language to write the script in.</param>
        /// <param name="ScriptGenerationParameters">Used to provide additional parameters for script generation, provide null for defaults.</param>
        /// <returns>The generated script.</returns>
        public virtual string GenerateStandaloneScript(CodeDomProvider SourceProvider, WeltaRia.ScriptGenerationParameters ScriptGenerationParameters)
        {
            // The Obsolete overloads without parameters pass null here, which means the defaults
            // are used.
            System.CodeDom.CodeCompileUnit MyUnit = this.GenerateCompileUnit(ScriptGenerationParameters);

            System.IO.TextWriter Writer = new System.IO.StringWriter();

            System.CodeDom.Compiler.CodeGeneratorOptions Options = new System.CodeDom.Compiler.CodeGeneratorOptions();
            // The C bracing style puts opening braces on their own lines in the generated source.
            Options.BracingStyle = "C";

            SourceProvider.GenerateCodeFromCompileUnit(MyUnit, Writer, Options);

            return Writer.ToString();
        }

        /// <summary>
        /// Creates the compile unit needed to run this scene in memory.
        /// </summary>
        /// <returns>The generated compile unit.</returns>
        [Obsolete]
        public virtual CodeCompileUnit GenerateCompileUnit()
        {
            return GenerateCompileUnit(null);
        }

        /// <summary>
        /// Creates the compile unit needed to run this scene in memory.
        /// </summary>
        /// <param name="ScriptGenerationParameters">Used to provide additional parameters for script generation, provide null for defaults.</param>
        /// <returns>The generated compile unit.</returns>
        public virtual CodeCompileUnit GenerateCompileUnit(WeltaRia.ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeCompileUnit oUnit = new CodeCompileUnit();
            // Every model is emitted as a type inside the single EDMLClasses namespace, so model
            // type names must not collide with one another.
            CodeNamespace oCodeNamespace = new CodeNamespace("EDMLClasses");
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("System"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("System.ComponentModel"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("System.Data"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("System.Collections"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("WeltaRia.PKLibrary"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("Microsoft.VisualBasic"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("WeltaRia"));
            oCodeNamespace.Imports.Add(new CodeNamespaceImport("ZALDETIA"));


            // Simple models are declared before complex models, and each list keeps its own order.
            foreach (AModel ChildModel in this.Models)
            {
                oCodeNamespace.Types.Add(ChildModel.GenerateDeclaration(ScriptGenerationParameters));
            }

            foreach (ComplexModel ChildModel in this.ComplexModels)
            {
                oCodeNamespace.Types.Add(ChildModel.GenerateDeclaration(ScriptGenerationParameters));
            }

            oUnit.Namespaces.Add(oCodeNamespace);

            return oUnit;
        }
        #endregion Inheritable Mutator Based Public Functions

        #region Required AEDMLElement Members
        /// <summary>
        /// Gets the type denoting an EDML element.
        /// </summary>
        /// <remarks>
        /// All inheriting classes should return their corrisponding type, please see the <see cref="ZALDETIA.EDMLCore.Elements.EDMLElementTypes"/>
        /// enumeration for more information.
        /// </remarks>
        public override EDMLElementTypes EDMLElementType
        {
            get { return EDMLElementTypes.Scene; }
        }

        /// <summary>
        /// Copies data from the source object unto this object.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            AScene TypedObject = (AScene)SourceObject;

            // A shallow copy adds the same model instances to this scene's lists. The ListChanged
            // handler then moves their ParentScene to this scene, away from the source.
            this.Models.Clear();
            foreach (SimpleModel Model in TypedObject.Models)
            {
                this.Models.Add(Model);
            }

            this.ComplexModels.Clear();
            foreach (ComplexModel Model in TypedObject.ComplexModels)
            {
                this.ComplexModels.Add(Model);
            }
        }

        /// <summary>
        /// Copies data from the source object unto this object, making a deep copy of the contained properties.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            AScene TypedObject = (AScene)SourceObject;

            // A deep copy clones each model, so the source models keep their ParentScene.
            this.Models.Clear();
            foreach (SimpleModel Model in TypedObject.Models)
            {
                this.Models.Add((SimpleModel)Model.DeepClone());
            }

            this.ComplexModels.Clear();
            foreach (ComplexModel Model in TypedObject.ComplexModels)
            {
                this.ComplexModels.Add((ComplexModel)Model.DeepClone());
            }
        }

        /// <summary>
        /// Loads the object from an EDML XmlElement.
        /// </summary>
        /// <remarks>
        /// This function expects the EDML XmlElement to be of the root node type "Scene".
        /// </remarks>
        /// <param name="SourceNode">The XmlElement to load the values from.</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the base class
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            //Load this object
            if (SourceNode.Name == EDMLRootNodeName)
            {
                // The loop variable is typed XmlElement, so a comment or text child under the
                // scene node makes the cast throw.
                foreach (XmlElement Node in SourceNode.ChildNodes)
                {
                    switch (Node.Name)
                    {
                        case "Models":
                            // Each section clears its list first, so loading replaces the existing
                            // models instead of adding to them.
                            this.Models.Clear();
                            foreach (XmlElement Child in Node.ChildNodes)
                            {
                                // The factory returns null for an unrecognised node, and that
                                // entry is skipped. A node that loads as the wrong model kind
                                // makes the cast throw.
                                SimpleModel NewItem = (SimpleModel)AModel.GetFromEDML(Child);
                                if (NewItem != null)
                                {
                                    this.Models.Add(NewItem);
                                }
                            }
                            break;
                        case "ComplexModels":
                            this.ComplexModels.Clear();
                            foreach (XmlElement Child in Node.ChildNodes)
                            {
                                ComplexModel NewItem = (ComplexModel)AModel.GetFromEDML(Child);
                                if (NewItem != null)
                                {
                                    this.ComplexModels.Add(NewItem);
                                }
                            }
                            break;
                    }
                }//end foreach Node
            }
        }

        /// <summary>
        /// Generates an EDML document representing the current instance of the class.
        /// </summary>
        /// <param name="ParentDocument">The parent document to base the generation of this document upon.  The document
        /// will generally provide the functions needed to create the document.</param>
        /// <param name="ParentNode">If the element to be generated is a subnode of a parent node in the final document,
        /// then this node should be that parent node.  If no parent node exists, then this node and the node ParentDocument
        /// are the same and denote the root of an EDML document.</param>
        /// <returns>The generated XmlElement or NULL if the element cannot be generated.</returns>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            // Empty lists write no container element. Loading such a document leaves those lists
            // untouched because no Clear runs for them.
            XmlElement NewNode = ParentDocument.CreateElement(EDMLRootNodeName);
            NewNode.SetAttribute("Type", Type.ToString());

            if (this.Models.Count > 0)
            {
                NewNode.AppendChild(ParentDocument.CreateElement("Models"));
                foreach (AModel Item in this.Models)
                {
                    // Each model is appended under the container that was just added, which at
                    // this point is LastChild.
                    NewNode.LastChild.AppendChild(Item.GenerateEDML(ParentDocument, NewNode.LastChild));
                }
            }
            if (this.ComplexModels.Count > 0)
            {
                NewNode.AppendChild(ParentDocument.CreateElement("ComplexModels"));
                foreach (ComplexModel Item in this.ComplexModels)
                {
                    NewNode.LastChild.AppendChild(Item.GenerateEDML(ParentDocument, NewNode.LastChild));
                }
            }
            return NewNode;
        }
        #endregion Required AEDMLElement Members


        #region Event Handling Functions

        private void oModels_ListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemAdded:
                    // NewIndex gives the position of the model that was just added.
                    this.oModels[e.NewIndex].ParentScene = this;
                    break;
            }
        }

        private void oComplexModels_ListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemAdded:
                    this.oComplexModels[e.NewIndex].ParentScene = this;
                    break;
            }
        }
        #endregion Event Handling Functions
    }
}
