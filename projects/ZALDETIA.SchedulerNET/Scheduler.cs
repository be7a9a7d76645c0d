/*
 * Holds the data passed around by a cutting and scheduling program: cut pieces, per-profile groups
 * of cuts, stock bars, optimizer settings, a paging request, parts and production runs. Cut data
 * travels as XML in three nested levels. MaterialCutList writes each MaterialCut, which writes
 * each of its CutParts, and each level embeds the child's string with WriteRaw. Loading walks the
 * same path in reverse: each level hands every child node's OuterXml to a fresh object's
 * LoadSerialization. The CloneMe methods build new lists so a copy can be edited apart from its
 * source, and CutPart keeps a private cursor that hands out its shared IDs in turn.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Xml;
using System.Reflection;
using TormeVex;
using TormeVex.Scheduling;

#endregion Using

namespace ZALDETIA.SchedulerNET
{
	#region Class CutPart

	/// <summary>
	/// Contains information about the items that were cut, in a cut by Interiors
	/// Saves information about the actual parts that were cut out including Length, ProfileID, order number, bin location, quantity
	/// </summary>
	public class CutPart : MarshalByRefObject
	{
		#region Fields

		private string m_sMaterialName = "";
		private string m_sIDNumber = "";
		private int m_iIndex;  // order of cut part appearance -> for fb indexes table FB_RDR2XYZ and FB_XYZ

		private int m_iFrameNum;
		private int m_iSashNum;
		/// <summary>
		/// IDs that this one cut piece stands for. It starts empty, the setter replaces the whole
		/// list, and GetAndIncrementNextIdNumber cycles through it.
		/// </summary>
		private List<string> m_IDsSharingCutPart = new List<string>();
		/// <summary>
		/// Position of the next ID that GetAndIncrementNextIdNumber will return. It starts at 0 and
		/// wraps back to 0 after the last entry. CloneMe does not copy it, so a clone always
		/// restarts at the first ID.
		/// </summary>
		private int m_iIndexOfNextIdInSharedList;
		private string m_sBinLocation = "";
		private string m_sOrderNumber = "";
		private string m_sProfileID = "";
		private string m_sComment = "";
		private string m_sStyle1 = "";
		private string m_sStyle2 = "";
		/// <summary>
		/// Starts empty rather than null. LoadSerialization leaves it unchanged when the XML has no
		/// Color element, so XML without that element keeps the value already held.
		/// </summary>
		private string m_sColor = string.Empty;
		private string m_sCode = "";
		private string m_sModelNumber = "";
		private string m_sPartNumber = "";


		/// <summary>
		/// Length of this cut piece. MaterialCut.CalculateTotalLength sums it over all cuts, and
		/// CalculateScrapAmount sums it over the scrap cuts only.
		/// </summary>
		private double m_fLength;
		private int m_iQty;
		private bool m_bScrap;
		/// <summary>
		/// StockLength and OriginalRepeatCount, like PartNumber, ModelNumber, Code and the shared
		/// ID list, are not written by GetSerialization. They survive CloneMe but not a
		/// serialize-then-load round trip.
		/// </summary>
		private double m_dStockLength = 0.0;
		private string m_sOriginalRepeatCount = "";

		#endregion Fields


		#region Methods

		public double StockLength
		{
			set { this.m_dStockLength = value; }
			get { return m_dStockLength; }

		}

		public string OriginalRepeatCount
		{
			set { this.m_sOriginalRepeatCount = value; }
			get { return m_sOriginalRepeatCount; }
		}


		public string PartNumber
		{
			set { this.m_sPartNumber = value; }
			get { return m_sPartNumber; }
		}

		public string ModelNumber
		{
			set { this.m_sModelNumber = value; }
			get { return m_sModelNumber; }
		}

		public string Code
		{
			set { this.m_sCode = value; }
			get { return m_sCode; }
		}
		public int Index
		{
			set { this.m_iIndex = value; }
			get { return m_iIndex; }
		}


		public int FrameNumber
		{
			set { this.m_iFrameNum = value; }
			get { return m_iFrameNum; }
		}

		public int SashNumber
		{
			set { this.m_iSashNum = value; }
			get { return m_iSashNum; }
		}


		public string MaterialName
		{
			set { this.m_sMaterialName = value; }
			get { return m_sMaterialName; }
		}


		public string IDNumber
		{
			set { this.m_sIDNumber = value; }
			get { return m_sIDNumber; }
		}

		public List<string> IDsSharingCutPart
		{
			set { this.m_IDsSharingCutPart = value; }
			get { return m_IDsSharingCutPart; }
		}

		public string BinLocation
		{
			set { this.m_sBinLocation = value; }
			get { return m_sBinLocation; }
		}

		public string OrderNumber
		{
			set { this.m_sOrderNumber = value; }
			get { return m_sOrderNumber; }
		}

		public string ProfileID
		{
			set { this.m_sProfileID = value; }
			get { return m_sProfileID; }
		}

		public string Comment
		{
			set { this.m_sComment = value; }
			get { return m_sComment; }
		}

		public string Style1
		{
			set { this.m_sStyle1 = value; }
			get { return m_sStyle1; }
		}

		public string Style2
		{
			set { this.m_sStyle2 = value; }
			get { return m_sStyle2; }
		}
		/// <summary>
		/// Color
		/// </summary>
		public string Color
		{
			set
			{
				this.m_sColor = value;
			}
			get
			{
				return this.m_sColor;
			}
		}

		public double Length
		{
			set { this.m_fLength = value; }
			get { return m_fLength; }
		}

		public int Qty
		{
			set { this.m_iQty = value; }
			get { return m_iQty; }
		}

		public bool IsScrap
		{
			set { this.m_bScrap = value; }
			get { return m_bScrap; }
		}

		/// <summary>
		/// Copies every field except the shared-ID cursor. The ID list goes into a new List, so
		/// adding or removing IDs on the clone leaves the original's list untouched; the strings
		/// themselves are shared, which is harmless because strings are immutable.
		/// </summary>
		public CutPart CloneMe()
		{
			CutPart oClone = new CutPart();

			// PART INFORMATION
			oClone.MaterialName = this.MaterialName;
			oClone.IDNumber = this.IDNumber;
			oClone.IDsSharingCutPart = new List<string>(this.IDsSharingCutPart);
			oClone.BinLocation = this.BinLocation;
			oClone.OrderNumber = this.OrderNumber;
			oClone.ProfileID = this.ProfileID;
			oClone.Comment = this.Comment;
			oClone.Style1 = this.Style1;
			oClone.Style2 = this.Style2;

			// CUT INFORMATION
			oClone.Length = this.Length;
			oClone.Qty = this.Qty;
			oClone.IsScrap = this.IsScrap;
			oClone.Index = this.Index;
			oClone.FrameNumber = this.FrameNumber;
			oClone.SashNumber = this.SashNumber;
			oClone.Color = this.Color;
			oClone.PartNumber = this.PartNumber;
			oClone.ModelNumber = this.ModelNumber;
			oClone.Code = this.Code;
			oClone.StockLength = this.StockLength;
			oClone.OriginalRepeatCount = this.OriginalRepeatCount;

			return oClone;
		}

		/// <summary>
		/// Builds a CutPart element with one child element per field, in a fixed order that
		/// LoadSerialization reads back by name. MaterialName is written first, and
		/// LoadSerialization looks at that first child for a CultureInfo attribute.
		/// </summary>
		public string GetSerialization()
		{
			StringBuilder output = new StringBuilder();
			XmlWriter writer = XmlWriter.Create(output, XmlSettingHelper.GetSettings());
			writer.WriteStartElement("CutPart");

			IFormatProvider formatInfo;
			// Invariant culture keeps the decimal point fixed. A Length of 1234.5 is written as
			// "1234.5" even on a machine whose culture uses a comma, so double.Parse on the
			// reading side gets the same value back.
			formatInfo = System.Globalization.CultureInfo.InvariantCulture;


			writer.WriteStartElement("MaterialName");
			writer.WriteString(m_sMaterialName);
			writer.WriteEndElement();

			writer.WriteStartElement("IDNumber");
			writer.WriteString(m_sIDNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("BinLocation");
			writer.WriteString(m_sBinLocation);
			writer.WriteEndElement();

			writer.WriteStartElement("OrderNumber");
			writer.WriteString(m_sOrderNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("ProfileID");
			writer.WriteString(m_sProfileID);
			writer.WriteEndElement();

			writer.WriteStartElement("Comment");
			writer.WriteString(m_sComment);
			writer.WriteEndElement();

			writer.WriteStartElement("Style1");
			writer.WriteString(m_sStyle1);
			writer.WriteEndElement();

			writer.WriteStartElement("Style2");
			writer.WriteString(m_sStyle2);
			writer.WriteEndElement();

			writer.WriteStartElement("Length");
			writer.WriteString(m_fLength.ToString(formatInfo));
			writer.WriteEndElement();

			writer.WriteStartElement("Qty");
			// Integers use the current culture's ToString, and LoadSerialization reads them back
			// with int.Parse under the current culture as well.
			writer.WriteString(m_iQty.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("IsScrap");
			// bool.ToString yields "True" or "False", which bool.Parse in LoadSerialization
			// accepts.
			writer.WriteString(m_bScrap.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("Index");
			writer.WriteString(m_iIndex.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("FrameNumber");
			writer.WriteString(m_iFrameNum.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("SashNumber");
			writer.WriteString(m_iSashNum.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("Color");
			writer.WriteString(m_sColor.ToString());
			writer.WriteEndElement();

			// Closes the CutPart root. Flush and Close must come before output.ToString, or
			// buffered text would be missing from the returned string.
			writer.WriteEndElement();
			writer.Flush();
			writer.Close();

			return output.ToString();
		}

		/// <summary>
		/// Fills this object from XML shaped like GetSerialization's output and overwrites the
		/// serialized fields in place. Every element except Color must be present: SelectSingleNode
		/// returns null for a missing one, and the InnerText access then throws. Fields that are
		/// not serialized keep their current values.
		/// </summary>
		public void LoadSerialization(string s)
		{
			XmlDocument xDoc = new XmlDocument();
			xDoc.LoadXml(s);
			XmlNode myNode = xDoc.DocumentElement;

			IFormatProvider formatInfo;
			formatInfo = System.Globalization.CultureInfo.InvariantCulture;

			// First child of the root, which in GetSerialization's output is the MaterialName
			// element. A CultureInfo attribute on it, if present, replaces the invariant culture
			// used to parse Length.
			XmlNode node = myNode.FirstChild;

			// The empty catch keeps the invariant culture when there is no first child, when that
			// child is not an element (its Attributes is then null), or when the culture name
			// cannot be resolved.
			try
			{
				for (int i = 0; i < node.Attributes.Count; i++)
				{
					if (node.Attributes[i].Name == "CultureInfo")
					{
						formatInfo = new System.Globalization.CultureInfo(node.Attributes[i].Value, true);
					}
				}
			}
			catch { }

			m_sMaterialName = myNode.SelectSingleNode("MaterialName").InnerText;
			m_sIDNumber = myNode.SelectSingleNode("IDNumber").InnerText;
			m_sBinLocation = myNode.SelectSingleNode("BinLocation").InnerText;
			m_sOrderNumber = myNode.SelectSingleNode("OrderNumber").InnerText;
			m_sProfileID = myNode.SelectSingleNode("ProfileID").InnerText;
			m_sComment = myNode.SelectSingleNode("Comment").InnerText;
			m_sStyle1 = myNode.SelectSingleNode("Style1").InnerText;
			m_sStyle2 = myNode.SelectSingleNode("Style2").InnerText;
			// Only Length uses the chosen culture. The integer fields below parse with the current
			// culture.
			m_fLength = double.Parse(myNode.SelectSingleNode("Length").InnerText, formatInfo);
			m_iQty = int.Parse((myNode.SelectSingleNode("Qty").InnerText));
			m_bScrap = bool.Parse((myNode.SelectSingleNode("IsScrap").InnerText));
			m_iIndex = int.Parse((myNode.SelectSingleNode("Index").InnerText));
			m_iFrameNum = int.Parse((myNode.SelectSingleNode("FrameNumber").InnerText));
			m_iSashNum = int.Parse(myNode.SelectSingleNode("SashNumber").InnerText);

			// Color     
			XmlNode tempColor = myNode.SelectSingleNode("Color");
			if (tempColor != null)
			{
				m_sColor = tempColor.InnerText;
			}

		}


		/// <summary>
		/// Returns the ID at the cursor and then advances the cursor, wrapping at the end. With IDs
		/// {A, B, C}, successive calls return A, B, C, A, B. An empty list throws
		/// ArgumentOutOfRangeException. The same happens if the list is replaced by one shorter
		/// than the current cursor position.
		/// </summary>
		public string GetAndIncrementNextIdNumber()
		{
			string returnId = m_IDsSharingCutPart[m_iIndexOfNextIdInSharedList];

			// When the cursor is on the last index (Count - 1) it goes back to 0; otherwise it
			// moves forward by one. With three IDs the cursor runs 0, 1, 2, 0.
			m_iIndexOfNextIdInSharedList = m_iIndexOfNextIdInSharedList ==
			   m_IDsSharingCutPart.Count - 1 ? 0 : m_iIndexOfNextIdInSharedList + 1;

			return returnId;
		}


		#endregion Methods
	}

	#endregion Class CutPart


	#region Class MaterialCutList
	/// <summary>
	/// Ordered list of MaterialCut objects with an XML form whose root is MaterialCutList and whose
	/// children are the MaterialCut elements.
	/// </summary>
	public class MaterialCutList : List<MaterialCut>
	{
		public string GetSerialization()
		{
			StringBuilder output = new StringBuilder();
			XmlWriter writer = XmlWriter.Create(output, XmlSettingHelper.GetSettings());
			writer.WriteStartElement("MaterialCutList");

			for (int i = 0; i < this.Count; i++)
			{
				MaterialCut myMC = this[i];
				// WriteRaw inserts the child's XML text without escaping, so each MaterialCut must
				// produce well-formed markup for the combined document to parse.
				writer.WriteRaw(myMC.GetSerialization());
			}

			writer.WriteEndElement();
			writer.Flush();
			writer.Close();

			return output.ToString();
		}

		/// <summary>
		/// Appends one MaterialCut per child node of the root, without clearing existing items.
		/// Loading into a non-empty list therefore adds to what is already there.
		/// </summary>
		public void LoadSerialization(string s)
		{
			XmlDocument xDoc = new XmlDocument();
			xDoc.LoadXml(s);

			foreach (XmlNode node in xDoc.DocumentElement.ChildNodes)
			{
				MaterialCut MC = new MaterialCut();
				MC.LoadSerialization(node.OuterXml);
				this.Add(MC);
			}
		}
	}
	#endregion Class MaterialCutList



	#region Class MaterialCut


	/// <summary>
	/// MaterialCut is concerned ONLY with the parts within the profile.  It is not
	/// dealing with each SPECIFIC item nor does it deal with items from other profiles.
	/// </summary>
	public class MaterialCut : MarshalByRefObject
	{
		#region Fields

		/// <summary>
		/// Cached sum of the cut lengths. It is updated only by CalculateTotalLength or the
		/// TotalLength setter, it is not serialized, and it can go stale after Cuts changes.
		/// </summary>
		private double m_fMaterialCutLength;
		/// <summary>
		/// Length of the stock material. This is the numeric value that is serialized, as the
		/// MaterialLength element.
		/// </summary>
		private double m_fMaterialLength;

		private string m_sProfileID;
		private CutPartsList m_oCuts;

		#endregion Fields


		#region Methods

		/// <summary>
		/// MaterialLength stays at the default 0 until it is set.
		/// </summary>
		public MaterialCut()
		{
			this.m_fMaterialCutLength = 0;
			this.m_sProfileID = string.Empty;
			this.m_oCuts = new CutPartsList();
		}

		/// <summary>
		/// TotalLength stays at the default 0 here. Call CalculateTotalLength once cuts have been
		/// added.
		/// </summary>
		public MaterialCut(double length)
		{
			this.m_fMaterialLength = length;
			this.m_sProfileID = string.Empty;
			this.m_oCuts = new CutPartsList();
		}
		#endregion Methods


		#region Properties

		public CutPartsList Cuts
		{
			set { this.m_oCuts = value; }
			get { return m_oCuts; }
		}

		/// <summary>
		/// This is a profileID not a MaterialID  -> this is confusing
		/// </summary>
		public string ProfileID
		{
			set { this.m_sProfileID = value; }
			get { return m_sProfileID; }
		}

		/// <summary>
		/// Total of all cuts of the SAME profile
		/// </summary>
		public double TotalLength
		{
			set { this.m_fMaterialCutLength = value; }
			get { return m_fMaterialCutLength; }
		}

		public double MaterialLength
		{
			set { this.m_fMaterialLength = value; }
			get { return m_fMaterialLength; }
		}
		#endregion Properties


		/// <summary>
		/// Resets the cached total and sums the Length of every cut, scrap included, then stores
		/// and returns the result. Cuts of 100, 250 and a 30 scrap piece give 380. An empty Cuts
		/// list gives 0.
		/// </summary>
		public double CalculateTotalLength()
		{
			this.m_fMaterialCutLength = 0;

			for (int i = 0; i < this.Cuts.Count; i++)
			{
				CutPart cp = this.Cuts[i];
				m_fMaterialCutLength += cp.Length;
			}

			return m_fMaterialCutLength;
		}

		/// <summary>
		/// Sums only the cuts flagged IsScrap and changes no state. For the 100, 250 and 30-scrap
		/// example it returns 30.
		/// </summary>
		public double CalculateScrapAmount()
		{
			double dScrapAmount = 0;

			for (int i = 0; i < this.Cuts.Count; i++)
			{
				CutPart cp = this.Cuts[i];
				if (cp.IsScrap)
				{
					dScrapAmount += cp.Length;
				}
			}

			return dScrapAmount;
		}

		/// <summary>
		/// Gets the serialization of this particular MaterialCut item.  This
		/// serialization includes the serialization of all CutParts that are in this
		/// MaterialCut.  This is needed by actual in the cutting room.
		/// </summary>
		/// <returns></returns>
		public string GetSerialization()
		{
			// Writes MaterialLength first and then Profile, so LoadSerialization's culture check
			// looks at the MaterialLength element.
			StringBuilder output = new StringBuilder();
			XmlWriter writer = XmlWriter.Create(output, XmlSettingHelper.GetSettings());
			writer.WriteStartElement("MaterialCut");

			IFormatProvider formatInfo;
			formatInfo = System.Globalization.CultureInfo.InvariantCulture;


			writer.WriteStartElement("MaterialLength");
			writer.WriteString(m_fMaterialLength.ToString(formatInfo));
			writer.WriteEndElement();

			writer.WriteStartElement("Profile");
			writer.WriteString(m_sProfileID);
			writer.WriteEndElement();

			// Write out all the cuts
			writer.WriteStartElement("CutParts");

			for (int i = 0; i < this.m_oCuts.Count; i++)
			{
				CutPart oCut = this.m_oCuts[i];
				writer.WriteRaw(oCut.GetSerialization());
			}

			writer.WriteEndElement();

			writer.WriteEndElement();
			writer.Flush();
			writer.Close();

			return output.ToString();
		}

		/// <summary>
		/// Used to load a MaterialCut from a serialized version of a MaterialCut object
		/// from the cutting room.
		/// </summary>
		/// <param name="s"></param>
		public void LoadSerialization(string s)
		{
			XmlDocument xDoc = new XmlDocument();
			xDoc.LoadXml(s);
			XmlNode myNode = xDoc.DocumentElement;

			IFormatProvider formatInfo;
			formatInfo = System.Globalization.CultureInfo.InvariantCulture;
			// First child of the root, the MaterialLength element in GetSerialization's output.
			// Its CultureInfo attribute only affects how MaterialLength is parsed; each CutPart
			// makes its own culture check on its own XML.
			XmlNode node = myNode.FirstChild;

			try
			{
				for (int i = 0; i < node.Attributes.Count; i++)
				{
					if (node.Attributes[i].Name == "CultureInfo")
					{
						formatInfo = new System.Globalization.CultureInfo(node.Attributes[i].Value, true);
					}
				}
			}
			catch { }

			m_fMaterialLength = double.Parse(myNode.SelectSingleNode("MaterialLength").InnerText, formatInfo);
			m_sProfileID = myNode.SelectSingleNode("Profile").InnerText;

			// The CutParts element is required. If it is missing, the foreach below throws on the
			// null node.
			XmlNode nodeCuts = myNode.SelectSingleNode("CutParts");
			// Each child element becomes a new CutPart that is appended to Cuts. Loading twice
			// into the same object duplicates the cuts, and TotalLength is not recomputed here.
			foreach (XmlNode nodeCut in nodeCuts)
			{
				CutPart oCut = new CutPart();
				oCut.LoadSerialization(nodeCut.OuterXml);
				this.Cuts.Add(oCut);
			}
		}
	}
	#endregion Class



	#region  CutPartsList

	public class CutPartsList : List<CutPart>
	{
		/// <summary>
		/// Builds a new list and fills it with CutPart.CloneMe copies. Editing a copied part does
		/// not touch the source part, and each copy's shared-ID cursor starts at 0.
		/// </summary>
		public CutPartsList CloneMe()
		{
			CutPartsList oCloneList = new CutPartsList();

			foreach (CutPart oCutPart in this)
			{
				CutPart oCloneCutPart = oCutPart.CloneMe();
				oCloneList.Add(oCloneCutPart);
			}

			return oCloneList;
		}
	}
	#endregion



	#region Class StockBarList
	public class StockBarList : List<StockBar>
	{
		#region Methods
		/// <summary>
		/// Builds a new list of StockBar copies made with StockBar.CloneMe, so changing a copy's
		/// quantity or cost leaves the source bars unchanged.
		/// </summary>
		public StockBarList CloneMe()
		{
			StockBarList clone = new StockBarList();
			foreach (StockBar stockBar in this)
			{
				clone.Add(stockBar.CloneMe());
			}
			return clone;
		}

		#endregion Methods
	}
	#endregion Class StockBarList



	#region Class StockBar

	public class StockBar : MarshalByRefObject
	{
		#region Fields
		private double m_dLength;
		private string m_sID;
		private double m_dCost;
		/// <summary>
		/// A quantity of -1 marks a bar as unlimited, following SetMaxQuantity's summary. The two
		/// shorter constructors default to -1.
		/// </summary>
		private int m_iQuantity;
		#endregion Fields

		#region Methods

		public StockBar()
		{
			this.m_sID = string.Empty;
			this.m_dLength = 0;
			this.m_dCost = 0;
			this.m_iQuantity = -1;
		}

		public StockBar(string ID, double Length)
		{
			this.m_sID = ID;
			this.m_dLength = Length;
			this.m_dCost = 0;
			this.m_iQuantity = -1;
		}

		/// <summary>
		/// The only constructor that takes a quantity, so it is the only way to start a bar with a
		/// finite count.
		/// </summary>
		public StockBar(string ID, double Length, double Cost, int Quantity)
		{
			this.m_sID = ID;
			this.m_dLength = Length;
			this.m_dCost = Cost;
			this.m_iQuantity = Quantity;
		}

		/// <summary>
		/// Sets this StockBar as being available in infinite amounts.
		/// </summary>
		public void SetMaxQuantity()
		{
			this.m_iQuantity = -1;
		}

		#endregion Methods


		#region Properties
		public string ID
		{
			set { this.m_sID = value; }
			get { return m_sID; }
		}

		public double Length
		{
			set { this.m_dLength = value; }
			get { return m_dLength; }
		}

		public double Cost
		{
			set { this.m_dCost = value; }
			get { return m_dCost; }
		}

		public int Quantity
		{
			set { this.m_iQuantity = value; }
			get { return m_iQuantity; }
		}
		#endregion Properties

		/// <summary>
		/// Copies all four fields through the full constructor, including a -1 unlimited quantity.
		/// </summary>
		public StockBar CloneMe()
		{
			StockBar clone = new StockBar(this.ID, this.Length, this.Cost, this.Quantity);
			return clone;
		}
	}
	#endregion Class StockBar



	/// <summary>
	/// Bundles the settings for a lineal optimization: the available stock bars, kerf and waste
	/// allowances, how many parts are cut at once, and an output file name. The Out fields receive
	/// the result.
	/// </summary>
	public class LinealOptimizationParameters : MarshalByRefObject
	{
		public StockBarList StockBars;
		public int NumberOfPartsCutAtOnce;
		public double KerfThickness;
		public double BarWaste;
		public double CutWaste;
		public String OutputFileName;

		/// <summary>
		/// The result fields start as 0, an empty message and false. Nothing in this class sets
		/// them afterwards.
		/// </summary>
		public double OutCalculatedScrapAmount;
		public String OutErrorMessage;
		public bool OutOptimizationSuccess;

		public LinealOptimizationParameters()
		{
			StockBars = new StockBarList();
			// Defaults: one part cut at a time, zero kerf and waste, no stock bars and no output
			// file name.
			NumberOfPartsCutAtOnce = 1;
			KerfThickness = 0.0;
			BarWaste = 0.0;
			CutWaste = 0.0;
			OutputFileName = string.Empty;

			OutErrorMessage = string.Empty;
			OutCalculatedScrapAmount = 0;
			OutOptimizationSuccess = false;
		}
	}



	#region Class Paging

	/// <summary>
	/// Describes a paged data request: fields, tables, filters, sorts, page position, and flags for
	/// which extra data to fetch. Its XML conversion is handed to BaseSerialization.
	/// </summary>
	public class Paging : BaseSerialization
	{
		#region Fields
		private string mFields = string.Empty;
		private string mTables = string.Empty;
		/// <summary>
		/// Paging defaults to page 1 with 100 rows per page, and the record count is requested
		/// unless GetRecordCount is cleared.
		/// </summary>
		private int mPageNo = 1;
		private int mPageSize = 100;
		private string mFilters = string.Empty;
		private string m_sFilter2 = string.Empty;
		private bool mGetRecordCount = true;
		private string mSorts = string.Empty;
		private DataTable mDataTable;
		private bool mGetQuoteHeader;
		private bool mGetContact;
		private bool mGetLIImage;
		private bool mGetLIMImage;
		private bool mGetLIELIMImage;
		private bool mGetData;
		private string mPK = string.Empty;
		private int mItemCount;
		private string mSPName = string.Empty;
		private int m_iSessionID;
		private bool m_GetLISpecialOrderImage;
		private bool m_GetLIAdditionalDrawing;
		private bool m_GetLIMAdditionalDrawing;
		#endregion Fields


		#region Methods

		/// <summary>
		/// Passes every public property of the runtime type to the base loader. A property added to
		/// this class or a subclass is therefore included without changing this method.
		/// </summary>
		public void LoadSerialization(string sXml)
		{
			PropertyInfo[] pInfo = this.GetType().GetProperties();
			base.LoadSerialization(sXml, this.GetType(), this, pInfo);
			return;
		}

		/// <summary>
		/// Writes into a writer that the caller supplies and positions. This wraps the base output
		/// in a Paging element but does not flush or close the writer.
		/// </summary>
		public void GetSerialization(XmlWriter oXmlTextWriter)
		{
			oXmlTextWriter.WriteStartElement("Paging");
			PropertyInfo[] pInfo = this.GetType().GetProperties();
			base.GetSerialization(oXmlTextWriter, this.GetType(), this, pInfo);
			oXmlTextWriter.WriteEndElement();
		}

		#endregion Methods
		#region Properties
		/// <summary>
		/// DataTable is the only property here that carries SerializationAttribute with false.
		/// </summary>
		[SerializationAttribute(false)]
		public DataTable DataTable
		{
			get { return this.mDataTable; }
			set { this.mDataTable = value; }
		}
		public bool GetLIImage
		{
			get { return this.mGetLIImage; }
			set { this.mGetLIImage = value; }

		}
		public bool GetLIMImage
		{
			get { return this.mGetLIMImage; }
			set { this.mGetLIMImage = value; }

		}

		public bool GetLIELIMImage
		{
			get { return this.mGetLIELIMImage; }
			set { this.mGetLIELIMImage = value; }

		}

		/// <summary>
		/// Add special order Image 
		/// </summary>        
		public bool GetLISpecialOrderImage
		{
			get { return this.m_GetLISpecialOrderImage; }
			set { this.m_GetLISpecialOrderImage = value; }

		}

		public bool GetLIAdditionalDrawing
		{
			get { return this.m_GetLIAdditionalDrawing; }
			set { this.m_GetLIAdditionalDrawing = value; }
		}

		public bool GetLIMAdditionalDrawing
		{
			get { return this.m_GetLIMAdditionalDrawing; }
			set { this.m_GetLIMAdditionalDrawing = value; }
		}

		public bool GetQuoteHeader
		{
			get { return this.mGetQuoteHeader; }
			set { this.mGetQuoteHeader = value; }

		}

		public bool GetContact
		{
			get { return this.mGetContact; }
			set { this.mGetContact = value; }
		}

		public bool GetQuoteNotes
		{
			get;
			set;
		}

		public bool GetLineItemNotes
		{
			get;
			set;
		}

		public bool GetLineItemExtraData
		{
			get;
			set;
		}
		
		public string PK
		{
			get { return this.mPK; }
			set { this.mPK = value; }
		}

		public string SPName
		{
			get { return this.mSPName; }
			set { this.mSPName = value; }
		}

		public string Fields
		{
			get { return this.mFields; }
			set { this.mFields = value; }
		}

		public string Tables
		{
			get { return this.mTables; }
			set { this.mTables = value; }
		}

		public int PageNo
		{
			get { return this.mPageNo; }
			set { this.mPageNo = value; }
		}

		public int PageSize
		{
			get { return this.mPageSize; }
			set { this.mPageSize = value; }
		}

		public string Filters
		{
			get { return this.mFilters; }
			set { this.mFilters = value; }
		}

		public string Filters2
		{
			get { return this.m_sFilter2; }
			set { this.m_sFilter2 = value; }
		}

		public bool GetRecordCount
		{
			get { return this.mGetRecordCount; }
			set { this.mGetRecordCount = value; }
		}

		public bool GetData
		{
			get { return this.mGetData; }
			set { this.mGetData = value; }
		}

		public bool ResultsSortedInCode
		{
			get;
			set;
		}

		public string Sorts
		{
			get { return this.mSorts; }
			set { this.mSorts = value; }
		}

		public int ItemCount
		{
			get { return this.mItemCount; }
			set { this.mItemCount = value; }
		}

		/// <summary>
		/// this is the session id assigned at the start of the database call used to
		/// identify entries in the temp tables using a primary key + user and session id.
		/// </summary>
		public int SessionID
		{
			get { return this.m_iSessionID; }
			set { this.m_iSessionID = value; }
		}

		#endregion Properties
	}
	#endregion Class Paging



	#region Class Part
	/// <summary>
	/// Schd_Part object contains a single part from a line item.  Each part may
	/// consist of multiple copies of the same part.  But regardless, each of the
	/// these parts has the same value and will share the same production characteristics.
	/// For example, a table (one part) may consist of 4 legs.  The legs (parts) may consist
	/// of metal inserts.  The 4 legs (a Part) will be created, not copied, for production.
	/// Then the 4 metal inserts will be created, not copied, for production.  The metal
	/// inserts may be constructed on a special machine, but the table, including the 4
	/// legs with metal inserts will be constructed on a different machine.
	/// </summary>
	public class Part
	{
		#region Fields

		private int m_iPartID;
		private int m_iParentAssmID;
		/// <summary>
		/// Part's strings are not initialized, so Code, WorkOrderNumber, JobName, LIMNumber and
		/// LINumber are null until they are set.
		/// </summary>
		private string m_sCode;

		private string m_sWorkOrderNumber;
		private double m_fValue;
		private bool m_bSpecialOrder;
		private string m_sJobName;
		private string m_sLIMNumber;
		private string m_sLINumber;

		private int m_iPartSequenceID;
		/// <summary>
		/// Stored as a double, so the available quantity can be fractional.
		/// </summary>
		private double m_fAvailableQty;
		#endregion Fields



		#region Properties
		public int PartID
		{
			get { return this.m_iPartID; }
			set { this.m_iPartID = value; }
		}

		public int ParentAssmID
		{
			get { return this.m_iParentAssmID; }
			set { this.m_iParentAssmID = value; }
		}

		public string Code
		{
			get { return m_sCode; }
			set { this.m_sCode = value; }
		}


		public double Value
		{
			get { return this.m_fValue; }
			set { this.m_fValue = value; }
		}

		public bool SpecialOrder
		{
			get { return this.m_bSpecialOrder; }
			set { this.m_bSpecialOrder = value; }
		}

		public string WorkOrderNumber
		{
			get { return this.m_sWorkOrderNumber; }
			set { this.m_sWorkOrderNumber = value; }
		}

		public int PartSequenceID
		{
			set { this.m_iPartSequenceID = value; }
			get { return m_iPartSequenceID; }
		}

		public string JobName
		{
			get { return m_sJobName; }
			set { m_sJobName = value; }
		}

		public string LIMNumber
		{
			get { return m_sLIMNumber; }
			set { m_sLIMNumber = value; }
		}

		public string LINumber
		{
			get { return m_sLINumber; }
			set { m_sLINumber = value; }
		}

		public double AvailablePartQty
		{
			set { this.m_fAvailableQty = value; }
			get { return m_fAvailableQty; }
		}
		#endregion Properties
	}
	#endregion Class Part



	#region Class PartLength
	/// <summary>
	/// Schd_PartLengths table has both PartSequenceID (which is specific for a single part)
	/// and the PartSequence of families of parts (multiples of a single part).
	///
	/// In Production Scheduling, when filling Schd_PartLengths table we store each part
	/// with the sp_SCHD_LineItem_GenerateSchedule with <FillBy> = 'Part'
	/// </summary>
	public class PartLength
	{
		int iPartSequenceID;
		double fLength;

		#region Properties
		public int PartSequenceID
		{
			set { this.iPartSequenceID = value; }
			get { return iPartSequenceID; }
		}

		public double Length
		{
			set { this.fLength = value; }
			get { return fLength; }
		}
		#endregion Properties
	}
	#endregion Class PartLength



	#region Class PartOptimization

	/// <summary>
	/// Result record for one optimized part group on one machine and schedule. It mixes public
	/// fields with properties whose private backing strings are declared further down.
	/// </summary>
	public class PartOptimization
	{
		public int ID;
		public int ScheduleID;
		public int MachineID;

		public string FixtureGroup;     // same label that has the MachineTypes,  its unique

		public string PartNumber;
		public double Length;

		public string MachineName
		{
			get { return m_sMachineName; }
			set { m_sMachineName = value; }
		}

		public string ScheduleName
		{
			get { return m_sScheduleName; }
			set { m_sScheduleName = value; }
		}

		public string CutLengthInstruction { get { return m_sCutLengthInstruction; } set { m_sCutLengthInstruction = value; } }
		/// <summary>
		/// The three lists are created per instance, so each PartOptimization starts with empty,
		/// non-null collections.
		/// </summary>
		public List<Part> Parts = new List<Part>();
		
		public CutPartsList CutParts = new CutPartsList();
		public MaterialCutList MaterialCuts = new MaterialCutList();

		private string m_sCutLengthInstruction = "";
		private string m_sScheduleName = "";
		private string m_sMachineName = "";
	}
	#endregion Class PartOptimization


	#region Class PartOptimizationGroup
	public class PartOptimizationGroup
	{
		#region Fields
		private string m_sFixtureGroup;
		/// <summary>
		/// Set independently of PartsOptimized. Nothing in this class keeps it equal to the number
		/// of cut parts actually held.
		/// </summary>
		private int m_nTotalCutParts;
		private List<PartOptimization> m_alPartsOptimized;
		#endregion Fields

		public PartOptimizationGroup()
		{
			this.m_sFixtureGroup = "";
			this.m_nTotalCutParts = 0;
			this.m_alPartsOptimized = new List<PartOptimization>();
		}

		#region Properties
		public string FixtureGroup
		{
			set { this.m_sFixtureGroup = value; }
			get { return m_sFixtureGroup; }
		}

		public int TotalCutParts
		{
			set { this.m_nTotalCutParts = value; }
			get { return m_nTotalCutParts; }
		}

		public List<PartOptimization> PartsOptimized
		{
			set { this.m_alPartsOptimized = value; }
			get { return m_alPartsOptimized; }
		}
		#endregion Properties
	}
	#endregion Class PartOptimizationGroup


	#region Class ProductionRun
	/// <summary>
	/// Identifies a single production run.  This is the necessary information used
	/// by the web services in order to modify, update, create, and delete a production
	/// run.
	/// </summary>
	public class ProductionRun
	{
		#region Fields
		private string m_sRunName;
		private int m_iRunID;


		/// <summary>
		/// Orders and Workstations are cloned through their own CloneMe in ProductionRun.CloneMe,
		/// while the line item and work order ID lists are copied element by element.
		/// </summary>
		private WorkOrderList m_oRunOrders;
		private ProductionRunStatus m_eStatus;
		private double m_fTotalHours;

		private DateTime m_dtEstimatedStart;
		private DateTime m_dtEstimatedComplete;
		private DateTime m_dtActualStart;
		private DateTime m_dtActualComplete;

		private List<Guid> m_alLineItems;
		private WorkstationList m_oWorkstations;

		private string m_sScheduleNumber;
		private string m_sHeadField1;
		private string m_sHeadField2;
		private string m_sHeadField3;
		private string m_sHeadField4;
		private string m_sHeadField5;
		private string m_sHeadField6;
		private string m_sHeadField7;
		private string m_sHeadField8;
		private string m_sHeadField9;
		private string m_sHeadField10;

		private ProductionRunType m_eRunType;
		private List<int> m_alWorkOrders;
		#endregion Fields

		/// <summary>
		/// Returns the run name. This can be null, because the constructor does not initialize
		/// m_sRunName.
		/// </summary>
		public override string ToString()
		{
			return m_sRunName;
		}

		public ProductionRun()
		{
			m_alLineItems = new List<Guid>();
			m_alWorkOrders = new List<int>();
			m_oWorkstations = new WorkstationList();
			m_oRunOrders = new WorkOrderList();
			// New runs start with the schedule number "100" rather than an empty string.
			m_sScheduleNumber = "100";

			m_sHeadField1 = "";
			m_sHeadField2 = "";
			m_sHeadField3 = "";
			m_sHeadField4 = "";
			m_sHeadField5 = "";
			m_sHeadField6 = "";
			m_sHeadField7 = "";
			m_sHeadField8 = "";
			m_sHeadField9 = "";
			m_sHeadField10 = "";

			// RunType defaults to Standard. Status is not set here and keeps its enum default.
			m_eRunType = ProductionRunType.Standard;
		}

		/// <summary>
		/// Builds a new run and copies every field into it. Orders and Workstations are copied
		/// through their CloneMe. LineItems and WorkOrders are appended to the clone's fresh lists,
		/// so adding to or removing from either list on the clone does not change the source.
		/// </summary>
		public ProductionRun CloneMe()
		{
			ProductionRun oClone = new ProductionRun();

			oClone.Name = m_sRunName;
			oClone.ScheduleNumber = m_sScheduleNumber;
			oClone.ID = m_iRunID;
			oClone.Orders = m_oRunOrders.CloneMe();
			oClone.Status = m_eStatus;
			oClone.TotalHours = m_fTotalHours;

			oClone.EstimatedStartDate = m_dtEstimatedStart;
			oClone.EstimatedCompleteDate = m_dtEstimatedComplete;
			oClone.ActualStartDate = m_dtActualStart;
			oClone.ActualCompleteDate = m_dtActualComplete;

			// AddRange on the constructor-made lists copies the Guid and int values. Assigning the
			// lists directly would make both runs share one list.
			oClone.LineItems.AddRange(m_alLineItems);
			oClone.WorkOrders.AddRange(m_alWorkOrders);
			oClone.Workstations = m_oWorkstations.CloneMe();
			oClone.RunType = m_eRunType;

			oClone.HeadField1 = this.HeadField1;
			oClone.HeadField2 = this.HeadField2;
			oClone.HeadField3 = this.HeadField3;
			oClone.HeadField4 = this.HeadField4;
			oClone.HeadField5 = this.HeadField5;
			oClone.HeadField6 = this.HeadField6;
			oClone.HeadField7 = this.HeadField7;
			oClone.HeadField8 = this.HeadField8;
			oClone.HeadField9 = this.HeadField9;
			oClone.HeadField10 = this.HeadField10;
			
			return oClone;


		}

		#region Properties
		/// <summary>
		/// User given name for this production run
		/// </summary>
		public string Name
		{
			get { return m_sRunName; }
			set { m_sRunName = value; }
		}

		/// <summary>
		/// User given number for this production run
		/// </summary>  
		public string ScheduleNumber
		{
			get { return m_sScheduleNumber; }
			set { m_sScheduleNumber = value; }
		}

		/// <summary>
		/// Runtime value assigned to identify this production run object None of the
		/// fields of this object are stored in the database.
		/// </summary>
		public int ID
		{
			get { return m_iRunID; }
			set { m_iRunID = value; }
		}

		/// <summary>
		/// The list of orders within this production run
		/// </summary>
		public WorkOrderList Orders
		{
			set { this.m_oRunOrders = value; }
			get { return m_oRunOrders; }
		}


		//
		// Info
		//
		public DateTime EstimatedStartDate
		{
			set { this.m_dtEstimatedStart = value; }
			get { return m_dtEstimatedStart; }
		}

		public DateTime EstimatedCompleteDate
		{
			set { this.m_dtEstimatedComplete = value; }
			get { return m_dtEstimatedComplete; }
		}

		public DateTime ActualStartDate
		{
			set { this.m_dtActualStart = value; }
			get { return m_dtActualStart; }
		}

		public DateTime ActualCompleteDate
		{
			set { this.m_dtActualComplete = value; }
			get { return m_dtActualComplete; }
		}
		#endregion Properties

		public ProductionRunStatus Status
		{
			set { this.m_eStatus = value; }
			get { return m_eStatus; }
		}

		public double TotalHours
		{
			set { this.m_fTotalHours = value; }
			get { return m_fTotalHours; }
		}

		public List<Guid> LineItems
		{
			set { this.m_alLineItems = value; }
			get { return m_alLineItems; }
		}

		public List<int> WorkOrders
		{
			set { this.m_alWorkOrders = value; }
			get { return m_alWorkOrders; }
		}

		public WorkstationList Workstations
		{
			set { this.m_oWorkstations = value; }
			get { return m_oWorkstations; }
		}

		public ProductionRunType RunType
		{
			set { this.m_eRunType = value; }
			get { return m_eRunType; }
		}

		public string HeadField1
		{
			set { this.m_sHeadField1 = value; }
			get { return m_sHeadField1; }
		}

		public string HeadField2
		{
			set { this.m_sHeadField2 = value; }
			get { return m_sHeadField2; }
		}

		public string HeadField3
		{
			set { this.m_sHeadField3 = value; }
			get { return m_sHeadField3; }
		}

		public string HeadField4
		{
			set { this.m_sHeadField4 = value; }
			get { return m_sHeadField4; }
		}

		public string HeadField5
		{
			set { this.m_sHeadField5 = value; }
			get { return m_sHeadField5; }
		}
		public string HeadField6
		{
			set { this.m_sHeadField6 = value; }
			get { return m_sHeadField6; }
		}
		public string HeadField7
		{
			set { this.m_sHeadField7 = value; }
			get { return m_sHeadField7; }
		}
		public string HeadField8
		{
			set { this.m_sHeadField8 = value; }
			get { return m_sHeadField8; }
		}
		public string HeadField9
		{
			set { this.m_sHeadField9 = value; }
			get { return m_sHeadField9; }
		}
		public string HeadField10
		{
			set { this.m_sHeadField10 = value; }
			get { return m_sHeadField10; }
		}
	}
	#endregion Class ProductionRun

	#region Class ProductionRunItem
	/// <summary>
	/// Links one line item, by Guid, to one work order, by numeric ID and number. Every field is
	/// left at its default until it is set.
	/// </summary>
	public class ProductionRunItem
	{
		private Guid m_gLineItemID;
		private int m_iWorkOrderID;
		private string m_sWorkOrderNumber;

		public ProductionRunItem()
		{

		}

		public Guid LineItemID
		{
			set { this.m_gLineItemID = value; }
			get { return m_gLineItemID; }
		}

		public int WorkOrderID
		{
			set
			{
				this.m_iWorkOrderID = value;
			}
			get
			{
				return m_iWorkOrderID;
			}
		}

		public string WorkOrderNumber
		{
			set { this.m_sWorkOrderNumber = value; }
			get { return m_sWorkOrderNumber; }
		}
	}
	#endregion Class ProductionRunItem





}
