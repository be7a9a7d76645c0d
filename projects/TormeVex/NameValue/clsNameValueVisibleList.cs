using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Text;

namespace TormeVex.NameValue
{
	/// <summary>
	///		This is used to keep track of the category mods for a model.
	/// </summary>
	[Serializable]
	public class clsNameValueVisibleList:AWTSBinarySerializationList<clsNameValueVisible>, ICloneable
	{
		#region Public function

		/// <summary>Initializes a new instance of the <c>clsNameValueList</c> class.</summary>
		public clsNameValueVisibleList() : base() {}

		/// <summary>Initializes a new instance of the <c>clsNameValueList</c> class.</summary>
		/// <param name="capacity">Passes to base.</param>
		public clsNameValueVisibleList( int capacity) : base( capacity) {}

		/// <summary>Initializes a new instance of the <c>clsNameValueList</c> class.</summary>
		/// <param name="collection">Passes to base.</param>
		public clsNameValueVisibleList( IEnumerable<clsNameValueVisible> collection) : base( collection) {}

		/// <summary>Initializes a new instance of the <c>clsNameValueList</c> class by wrapping the given <c>ArrayList</c>.</summary>
		/// <param name="collection">Passes to base.</param>
		public clsNameValueVisibleList( System.Collections.ArrayList collection) : this( collection, false) {}

		/// <summary>
		/// Initializes a new instance of the <c>clsNameValueList</c> class by treating each
		/// clsNameValueVisible in the <c>ArrayList</c> as a <c>clsNameValueVisible</c>.
		/// </summary>
		/// <param name="collection"><c>ArrayList</c> of <c>clsNameValueVisible</c>s.</param>
		/// <param name="Clone">True to deep copy all <c>clsNameValueVisible</c>s.</param>
		public clsNameValueVisibleList(System.Collections.ArrayList collection, bool Clone ) : base( collection.Capacity )
		{
			// With Clone false the new list shares the same item objects, so edits through either
			// list show in both; a non-clsNameValueVisible element in the ArrayList throws
			// InvalidCastException.
			foreach( clsNameValueVisible nvv in collection ) 
				this.Add( ( Clone ) ? (clsNameValueVisible) nvv.Clone() : nvv );
		}

		/// <summary>
		/// Same copy rule as the ArrayList overload: shallow unless Clone is true, and capacity is
		/// taken from the source list rather than its count.
		/// </summary>
		public clsNameValueVisibleList( clsNameValueVisibleList collection, bool Clone ) : base( collection.Capacity )
		{
			foreach( clsNameValueVisible nvv in collection ) 
				this.Add( ( Clone ) ? (clsNameValueVisible) nvv.Clone() : nvv );
		}

		/// <summary>
		/// Performs a deep copy.
		/// </summary>
		/// <returns>this.</returns>
		public object Clone()
		{
			// Each item is cloned, so changing an item in the copy leaves this list's items
			// untouched.
			clsNameValueVisibleList list = new clsNameValueVisibleList( this.Count );
			foreach( clsNameValueVisible nvv in this )
				list.Add( (clsNameValueVisible) nvv.Clone() );

			return list;
		}

		/// <summary>
		/// Returns the total amount of all the clsNameValueVisibles.
		/// </summary>
		public double TotalAmount
		{
			get
			{
				// An empty list totals 0, which ModGroup treats as having no list price.
				double amt = 0;

				foreach( clsNameValueVisible nvv in this ) 
					amt += nvv.ValueD;
				
				return amt;
			}
		}

		/// <summary>
		/// Returns all clsNameValueVisibles for which Custom is true.
		/// </summary>
		/// <returns></returns>
		public clsNameValueVisibleList GetAllCustomValues()
		{
			// The result holds the same item objects, not copies, as do the other subset methods.
			clsNameValueVisibleList list = new clsNameValueVisibleList();

			foreach( clsNameValueVisible nvv in this )
				if( nvv.Custom )
					list.Add( nvv );

			return list;
		}

		/// <summary>Returns a subset of the <c>clsNameValueVisible</c>s with a matching Grouper.</summary>
		/// <param name="Grouper">The Grouper to search by.  Pass null for all groups.</param>
		/// <returns><c>clsNameValueVisibleList</c>.</returns>
		public clsNameValueVisibleList Subset( string Grouper )
		{
			clsNameValueVisibleList list = new clsNameValueVisibleList( this.Count);

			foreach( clsNameValueVisible nvv in this )
			{
				// Plain string equality, so passing null matches only items whose Grouper is null,
				// not every group.
				if( nvv.Grouper == Grouper ) 
					list.Add( nvv );
			}

			return list;
		}

		/// <summary>Returns a subset of the <c>clsNameValueVisible</c>s with a matching Visibility.</summary>
		/// <param name="visible">Visibity used to search by.</param>
		/// <returns><c>clsNameValueVisibleList</c>.</returns>
		public clsNameValueVisibleList SubsetVisible( bool visible )
		{
			clsNameValueVisibleList list = new clsNameValueVisibleList( this.Count);

			foreach( clsNameValueVisible nvv in this )
			{
				if( nvv.Visible == visible ) 
					list.Add( nvv );
			}

			return list;
		}

		/// <summary>Returns a subset of the <c>clsNameValueVisible</c>s with a matching Name field.</summary>
		/// <param name="Name">Search string.</param>
		/// <param name="Comparison">Pass <c>OrdinalIgnoreCase</c> for a case insensitive compare.</param>
		public clsNameValueVisibleList SubsetName( string Name, StringComparison Comparison )
		{
			clsNameValueVisibleList list = new clsNameValueVisibleList( this.Count);

			foreach( clsNameValueVisible nvv in this )
				if( nvv.Name.Equals( Name, Comparison) )
					 list.Add( nvv );

			return list;
		}

		/// <summary>
		/// Returns a 
		/// <c>Dictionary</c> of Grouper to 
		/// <c>clsNameValueVisibleList</c>.
		/// </summary>
		public Dictionary<string, clsNameValueVisibleList> IndexByGroup()
		{
			// The initial capacity is only a sizing hint; the dictionary's key count is the number
			// of distinct groupers.
			Dictionary<string, clsNameValueVisibleList> GrouperToList = new Dictionary<string, clsNameValueVisibleList>( this.Capacity) ;
			clsNameValueVisibleList list;
			string grouper;

			foreach( clsNameValueVisible nvv in this ) 
			{
				grouper = nvv.Grouper;
				// Null groupers are filed under the empty string, since a Dictionary key cannot be
				// null; items with a null grouper and with an empty grouper therefore share one
				// list.
				if( grouper == null) grouper = string.Empty;
				if( !GrouperToList.TryGetValue( grouper , out list) )
				{
					list = new clsNameValueVisibleList();
					GrouperToList.Add( grouper, list);
				}
				list.Add( nvv );				
			}

			return GrouperToList;
		}

		/// <summary>
		/// Removes all <c>clsNameValueVisibles</c> with a matching <c>Grouper</c>.
		/// </summary>
		public void RemoveGroup( string Grouper)
		{
			// Walks backwards so RemoveAt does not shift items that have not yet been checked.
			for( int i=base.Count-1; 0<=i; i--)
				if( base[i].Grouper == Grouper)
					base.RemoveAt(i);
		}

		/// <summary>
		/// Returns a custom string serialization of this list.
		/// </summary>
		/// <param name="IsPriceMod">Serialization flag</param>
		/// <returns>Custom string serialization.</returns>
		public string GetSerialization( bool IsPriceMod)
		{
			StringBuilder sb = new StringBuilder();
            // The writer is created on the StringBuilder and must be flushed and closed before the
            // builder is read, or the output may be incomplete.
            XmlWriter oWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

			oWriter.WriteStartElement("NameValueVisibles" );
			
			foreach( clsNameValueVisible nvv in this )
				nvv.WriteSerialization( "NameValueVisible", oWriter, IsPriceMod );

			oWriter.WriteEndElement();

			oWriter.Flush();
			oWriter.Close(); 

			return sb.ToString();
		}

		/// <summary>
		/// Fills in the this object by parsing the custom string serialization.
		/// </summary>
		/// <param name="XML">Custom string serialization.</param>
		/// <param name="IsPriceMod">Serialization flag</param>
		public void LoadSerialization( string XML, bool IsPriceMod )
		{
			XmlDocument gov = new XmlDocument();
			gov.LoadXml(XML);
			// Only element children become items; whitespace, comments and text under the root are
			// skipped. Items are appended, so loading into a non-empty list keeps the existing
			// entries.
			foreach( XmlNode nvvNode in gov.DocumentElement.ChildNodes)
			{
				if( nvvNode.NodeType == XmlNodeType.Element)
				{
					clsNameValueVisible nvv = new clsNameValueVisible();

					// IsPriceMod must match the value used when writing, since the same flag
					// drives both directions.
					nvv.LoadSerialization( nvvNode, IsPriceMod);
					this.Add( nvv);
				}
			}
		}

		/// <summary>
		/// Returns a custom string serialization of an array clsNameValueVisibleList
		/// </summary>
		/// <param name="Lists">Array clsNameValueVisibleList</param>
		/// <param name="IsPriceMod">Serialization flag</param>
		/// <returns>Array of string serializations.</returns>
		public static string[] GetSerialization( clsNameValueVisibleList[] Lists, bool IsPriceMod)
		{
			if( Lists == null) return null;
			// Null entries stay null in the output, so positions line up with the input array.
			string[] XMLs = new string[Lists.Length];
			for(int i = 0; i < Lists.Length; i++)
				if( Lists[i] != null)
					XMLs[i] = Lists[i].GetSerialization( IsPriceMod);
			return XMLs;
		}

		/// <summary>
		/// Returns an array of clsNameValueVisibleLists parsed from the custom string serialization.
		/// </summary>
		/// <param name="XMLs">Custom string serialization.</param>
		/// <param name="IsPriceMod">Serialization flag</param>
		/// <returns>Array of clsNameValueVisibleLists.</returns>
		public static clsNameValueVisibleList[] LoadSerialization(string[] XMLs, bool IsPriceMod)
		{
			if( XMLs == null) return null;
			// A null string yields a null list at the same index rather than an empty list.
			clsNameValueVisibleList[] Lists = new clsNameValueVisibleList[XMLs.Length];

			for(int i = 0; i < XMLs.Length; i++)
				if( XMLs[i] != null)
				{
					Lists[i] = new clsNameValueVisibleList();
					Lists[i].LoadSerialization( XMLs[i], IsPriceMod);
				}

			return Lists;
		}

		#endregion

		#region Serialization functions

        /// <summary>
        /// By incrementing this number you will void ALL currently saved binary serializations using this object.  For obvious reasons, this should be done only for versioning, and then only when there is a change which breaks the Read/Write methods.
        /// </summary>
        protected override short BinarySerializeVersion
        {
            get
            {
                // Changing this makes every binary stream written under the old number unreadable.
                return m_iBinarySerializeVersion;
            }
        }
        /// <summary>Constant for binary serialization version.</summary>
        const short m_iBinarySerializeVersion = 1;

        /// <summary>
        /// Returns the type of the items in the list
        /// </summary>
        protected override System.Type ChildObjectType
        {
            // The base list uses this type when reading items back from a binary stream.
            get { return typeof(clsNameValueVisible); }
        }

		#endregion
	}

}
