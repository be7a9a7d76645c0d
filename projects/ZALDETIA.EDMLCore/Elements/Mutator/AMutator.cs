/*
 * Reads and writes mutator elements of EDML and supplies the defaults that concrete mutators
 * override. In the EDML, a "Mutator" wrapper carries a Type attribute and holds the type-specific
 * element as its first child. GetFromEDML reads the Type, builds the matching subclass and hands
 * it that child; BlankMutator's LoadFromEDML then climbs back to the wrapper for the shared base
 * data. GenerateEDML builds the wrapper, and subclasses append their own child to it. Code is
 * generated as pre-statements, a main statement and post-statements, which default to empty
 * collections and a null statement.
 */
using System;
using System.Xml;
using System.CodeDom;

namespace ZALDETIA.EDMLCore.Elements.Mutator
{
	/// <summary>
	/// Summary description for AMutator.
	/// </summary>
	public abstract class AMutator : AEDMLElement
	{
		#region Constants

		public const string EDMLRootNodeName = "Mutator";

		#endregion

		#region Public Static Functions

		/// <summary>
		/// Returns null when the node is not named "Mutator", has no Type attribute, or names a
		/// type with no case below, such as NotSpecified. Enum.Parse is case-sensitive here, so
		/// "blankmutator" fails. That failure, and a first child that is not an element and so
		/// fails the cast, both come out as the wrapping exception.
		/// </summary>
		public static AMutator GetFromEDML(XmlElement SourceNode)
		{
			
			AMutator ConvertedMutator = null;
			
			if (SourceNode.Name == EDMLRootNodeName)
			{
                XmlAttribute oTypeAtt = SourceNode.GetAttributeNode("Type");
				if (oTypeAtt != null)
				{
					try 
					{
                        MutatorTypes eType = (MutatorTypes)Enum.Parse(typeof(MutatorTypes), oTypeAtt.Value);

						switch (eType)
						{
							case MutatorTypes.BlankMutator:
                                ConvertedMutator = new BlankMutator();
                                ConvertedMutator.LoadFromEDML((XmlElement)SourceNode.FirstChild);
								break;
							case MutatorTypes.PropertyMutator:
                                ConvertedMutator = new PropertyMutator();
                                ConvertedMutator.LoadFromEDML((XmlElement)SourceNode.FirstChild);
								break;
						}
					}
					catch (Exception e)
					{
						throw new Exception("Error occured while parsing XML document", e);
					}
				}
			}
			
			return ConvertedMutator;
		}

		#endregion

		#region Constructors

		public AMutator() : base() { }

		#endregion

		#region Virtual Properties

		/// <summary>
		/// Subclasses override this value. GenerateEDML writes it as the Type attribute, and
		/// GetFromEDML parses it back to choose the subclass.
		/// </summary>
		public virtual MutatorTypes Type
		{
			get { return MutatorTypes.NotSpecified; }
		}

		#endregion

		#region Virtual Member Functions

		public virtual CodeStatement GenerateStatement()
		{ return null; }
        
		public virtual CodeStatementCollection GeneratePreStatements()
		{ return new CodeStatementCollection(); }

		public virtual CodeStatementCollection GeneratePostStatements()
		{ return new CodeStatementCollection(); }

		#endregion

		#region Public Member Functions

		/// <summary>
		/// Builds a fresh mutator of the requested type that keeps only this one's UniqueID; no
		/// other state carries over, and a type with no case gives null. A new PropertyMutator gets
		/// placeholder target and value objects so those members are not null.
		/// </summary>
		public AMutator ConvertType(MutatorTypes NewType)
		{
            AMutator NewMutator = null;

			switch (NewType)
			{
				case MutatorTypes.BlankMutator:
					NewMutator = new BlankMutator();
					NewMutator.UniqueID = this.UniqueID;
					break;
				case MutatorTypes.PropertyMutator:
					NewMutator = new PropertyMutator();
					NewMutator.UniqueID = this.UniqueID;
					((PropertyMutator)NewMutator).TargetProperty = new Value.PropertyBindingValue(new Property.GenericProperty("", ""), "[CURRENT]");
                    ((PropertyMutator)NewMutator).MutationValue = new Value.StaticValue("", "");
					break;
			}

			return NewMutator;
		}

		#endregion
        
		#region Overridden Public Properties

		public override EDMLElementTypes EDMLElementType
		{
			get { return EDMLElementTypes.Mutator; }	
		}
		#endregion

		#region Overridden Public Member Functions

		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
		}

		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
		}
        
		public override void LoadFromEDML(XmlElement SourceNode)
		{
			base.LoadFromEDML (SourceNode);
		}

        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            // Only the wrapper and its Type attribute are built here. ParentNode is not used and
            // the node is not attached, so the caller must append it.
            XmlElement RootNode = ParentDocument.CreateElement(EDMLRootNodeName);
            RootNode.SetAttribute("Type", this.Type.ToString());
            
			return RootNode;
        }

        #endregion
	}
}
