/*
 * Turns configurator XML into the routing and bill-of-materials collections of a WorkOrder.
 * LoadRoutings parses oWO.RoutingsXml through LoadAssemblies, then merges the workstation steps of
 * every sub-assembly into one entry per workstation name with summed used capacity. LoadBOM
 * fetches BOM XML for the line item from the scheduler data access object and fills both the flat
 * BOM (LoadBillOfMaterials) and the glass BOM lists (LoadGlassBOM) from the same parsed document.
 * When no BOM XML is stored, LoadBOM goes through LoadBOMFromConfigurator, which saves any fetched
 * XML and calls LoadBOM again. The Unload methods null the same WorkOrder members the Load methods
 * fill, and exceptions caught while parsing are written to the console and reported as false.
 */
namespace ZALDETIA.SchedulerNET
{
	using System;
	using System.IO;
	using TormeVex;
	using ZALDETIA.IDataAccess;
	using TormeVex.Brands;
	using TormeVex.Scheduling;
	using System.Xml;
	using ZALDETIA.SchedulerNET;
	using System.Drawing;
	using ZALDETIA.User;
	using System.Collections;

	/// <summary>
	/// Loads routings and bills of materials for work orders from configurator XML.
	/// </summary>
	public class CallParadigm 
	{
		#region Class Level Declarations

		private ConfiguratorStruct oCS;
		private IDataAccess oDA = null;
		private Icon icon;
		private clsUser oUser;
		/// <summary>
		/// Scheduler data access; LoadBOM reads BOM XML through it and LoadBOMFromConfigurator
		/// writes BOM XML back, both keyed by the line item ID as a string.
		/// </summary>
		private BaseDataAccess m_oSchedulerDA = null;
		private ZALDETIA.ApplicationObject.clsApplicationObject AppObject;
		#endregion

		public CallParadigm(ConfiguratorStruct oCS, IDataAccess oDA, Icon oIcon, clsUser oUser, BaseDataAccess oSDA,
			ZALDETIA.ApplicationObject.clsApplicationObject appObject)
		{ 
			// Stores the passed collaborators as they are, with no null checks; LoadBOM and
			// LoadBOMFromConfigurator dereference m_oSchedulerDA, so it must be non-null before
			// they run.
			this.oCS = oCS;
			this.oDA = oDA;
			this.icon = oIcon;
			this.oUser = oUser;
			this.m_oSchedulerDA = oSDA;
			this.AppObject = appObject;
		}


		#region Configurator stuff

		/// <summary>
		/// Launches the configurator window
		/// </summary>
		/// <returns>Boolean indicating successful configuration updates</returns>
		public bool LaunchConfigurator(string LineItemMasterID)
		{
			// Init vars
			bool bReturn = false;

			return bReturn;
		}

		/// <summary>
		/// Unloads the member variables that contain the routings from the paradigm configurator
		/// </summary>
		public void UnloadRoutings(ref WorkOrder oWO)
		{
			// Leaves both members null rather than empty; code that enumerates them must run
			// LoadRoutings first, which replaces them with fresh collections.
			oWO.Assemblies = null;
			oWO.WorkStations = null;
		}
		
		/// <summary>
		/// Unloads the member variables that contain the BOM from the paradigm configurator
		/// </summary>
		public void UnloadBOM(ref WorkOrder oWO)
		{
			// Leaves both BOM members null; LoadBOM assigns new lists only after the BOM document
			// parses.
			oWO.BOM = null;
			oWO.GlassBOM = null;
		}

		/// <summary>
		/// This method will load the packaging routings from paradigm configurator
		/// Returns a boolean indicating the success of the qurey
		/// </summary>
		public bool LoadRoutings(ref WorkOrder oWO, bool IgnoreErrors)
		{
			// Init vars
			bool bReturn = false;
			// Reset before the XML check, so an empty RoutingsXml leaves empty collections rather
			// than the previous routings; an exception midway can leave WorkStations partly
			// filled.
			oWO.Assemblies = new ArrayList();
			oWO.WorkStations = new WorkstationList();
			Workstation oWs;

			if (oWO.RoutingsXml!=null && oWO.RoutingsXml.Length > 0 )	
			{
				XmlDocument doc = new XmlDocument();
				// A null resolver keeps LoadXml from fetching external DTDs or entities referenced
				// by the XML.
				doc.XmlResolver = null;
				try
				{
					// Load the XMl
					doc.LoadXml(oWO.RoutingsXml);
					// load subassemblies and there routings
					oWO.Assemblies = LoadAssemblies(doc);
					// Populate the workstation list in the WorkOrder
					foreach(SubAssembly oSA in oWO.Assemblies)
					{
						foreach(Workstation oW in oSA.WorkCenterSteps)
						{
							bool bExists = false;
							// Workstations are matched by Name only; the first step seen with a
							// given name supplies ID and MaxCapacity for the merged entry, and
							// later steps with that name do not change them.
							foreach(Workstation oTmpW in oWO.WorkStations)
							{
								if(oW.Name == oTmpW.Name) 
								{
									bExists = true;
								}
							}
							if(!bExists)
							{
								oWs = new Workstation();	
								oWs.ID = oW.ID;
								oWs.Name = oW.Name;
								oWs.MaxCapacity = oW.MaxCapacity;
								oWO.WorkStations.Add(oWs);
							}
						}
					}
					// The merged entries start at zero and then receive the sum of CapacityUsed
					// over every step with the same name; for example, steps named Saw with 2 and
					// 3 in two sub-assemblies give one Saw entry with 5.
					foreach(Workstation oW in oWO.WorkStations)
					{
						oW.CapacityUsed = 0;
					}
					foreach(SubAssembly oSA in oWO.Assemblies)
					{
						foreach(Workstation oW in oSA.WorkCenterSteps)
						{
							foreach(Workstation oTmpW in oWO.WorkStations)
							{
								if(oW.Name == oTmpW.Name) 
								{
									oTmpW.CapacityUsed += oW.CapacityUsed;
									// Names are unique in WorkStations after the first pass, so
									// stopping at the first match adds each step's capacity
									// exactly once.
									break;
								}
							}
						}
					}
					bReturn = true;
				}
				catch (Exception exp) // XML errors
				{
					// Any exception from parsing or from LoadAssemblies, such as a missing element
					// or an unparsable number, lands here; only console output is produced and the
					// caller sees false.
					Console.Write("Exception occurred (CallParadigm:LoadRoutings\n\n" 
						+ "Message\n" + "-------\n" + exp.Message + "\n\n" 
						+ "Source\n"+ "------\n" + exp.Source + "\n\n"
						+ "Stack\n" + "-----\n" + exp.StackTrace + "\n\n");
					bReturn = false;
				}		
			}
			else   // No configurations for the lineitem
			{
				// With no routing XML the result is just IgnoreErrors, so callers can treat
				// unconfigured line items as success.
				if (IgnoreErrors)
				{
					bReturn = true;
				}
				else
				{
					bReturn =false;
				}
			}
			return bReturn;
		}

		/// <summary>
		/// This method will load The Bill of Materials
		/// </summary>
		public bool LoadBOM(ref WorkOrder oWO, bool IgnoreErrors)
		{
			// Init vars
			bool bReturn = false;
			// Read outside the try, so an exception from the data access call propagates to the
			// caller instead of returning false.
			string LineItemBOM = m_oSchedulerDA.GetBOMForLineItem(oWO.LineItemID.ToString());
			XmlDocument doc;
			
			if (LineItemBOM != null && LineItemBOM.Length > 0 )	
			{
				doc = new XmlDocument();
				doc.XmlResolver = null;
				try
				{
					// Load the Document
					doc.LoadXml(LineItemBOM);
					// Populate the BOM and Glass BOM
					oWO.BOM = LoadBillOfMaterials(doc, oWO.LineItemID.ToString());
					// Both lists come from the same parsed document; if LoadGlassBOM throws, BOM
					// already holds the new list while GlassBOM keeps its previous value.
					oWO.GlassBOM = LoadGlassBOM(doc, oWO.LineItemID.ToString());
					bReturn = true;
				}
				catch (Exception exp) // XML errors
				{
					Console.Write("Exception occurred (CallParadigm:LoadBOM\n\n" 
						+ "Message\n" + "-------\n" + exp.Message + "\n\n" 
						+ "Source\n"+ "------\n" + exp.Source + "\n\n"
						+ "Stack\n" + "-----\n" + exp.StackTrace + "\n\n");
					bReturn = false;
				}
		
			}
			else  // No BOM present Treat this as Order Extraction for Early Exploring Workorders
			{
				// With IgnoreErrors the configurator result is discarded and true is returned;
				// otherwise the result of the fetch, save and reload is returned.
				if(!IgnoreErrors)
				{
					bReturn = LoadBOMFromConfigurator(ref oWO);
				}
				else
				{
					LoadBOMFromConfigurator(ref oWO);
					bReturn = true;
				}
			}
			return bReturn;
		}
	
		/// <summary>
		/// This will get the BOM xml from the paradigm configurator
		/// </summary>
		/// <param name="oWO"></param>
		/// <returns></returns>
		public string GetBOMFromConfigurator(WorkOrder oWO)
		{
			// Init the vars
			string strXmlBOM = null;
			return strXmlBOM;
		}

		/// <summary>
		/// This will get the BOM from paradigm and save it to the database
		/// </summary>
		public bool LoadAndSaveBOMFromConfigurator(ref WorkOrder oWO)
		{
			// Delegates to the private LoadBOMFromConfigurator, where the save to the database
			// happens.
			return LoadBOMFromConfigurator(ref oWO);
		}

		private string ConvertIcon(Icon icon)
		{
			// Writes the icon into an in-memory stream and returns those bytes as Base64 text.
			MemoryStream stream = new MemoryStream();
			icon.Save(stream);
			return System.Convert.ToBase64String(stream.ToArray());
		}

		/// <summary>
		/// Gets the BOM from the configurator, saves it and loads it into the work order
		/// </summary>
		private bool LoadBOMFromConfigurator(ref WorkOrder oWO)
		{
			// Init the vars
			bool bReturn = false;
			string strXmlBOM = GetBOMFromConfigurator(oWO);
			
			// Only non-empty XML is stored on oWO.BOMXml and persisted; the reload passes
			// IgnoreErrors as true, and LoadBOM then reads the BOM back through GetBOMForLineItem,
			// not from oWO.BOMXml.
			if (strXmlBOM != null && strXmlBOM.Length > 0)
			{
				oWO.BOMXml = strXmlBOM;
				m_oSchedulerDA.SaveBOMXml(oWO.LineItemID.ToString(),strXmlBOM);
				bReturn = LoadBOM(ref oWO, true);
			}
			return bReturn;
		}

		/// <summary>
		/// Returns the value of the attribute at position Count, so element names matter but
		/// attribute names do not; a null node, or one with fewer than Count+1 attributes, throws
		/// NullReferenceException, which the try blocks in LoadRoutings and LoadBOM turn into a
		/// false result.
		/// </summary>
		private string GetAttrValue(XmlNode node, int Count)
		{
			XmlNamedNodeMap attrs = node.Attributes;
			return attrs.Item(Count).Value;
		}

		/// <summary>
		/// Each child of the Assemblies root becomes a SubAssembly whose name and four report
		/// fields are the first attribute of the like-named child elements, and each child of its
		/// Workcenters element becomes one Workstation step.
		/// </summary>
		private SubAssemblyList LoadAssemblies(XmlDocument doc)
		{
			// Out bound dataset
			SubAssemblyList oReturn = new SubAssemblyList();
			SubAssembly oSa;
			Workstation oWS;
			// Temp Vars
			System.Xml.XmlNode Node;
			System.Xml.XmlNode AssembliesNode;
			System.Xml.XmlNode WorkStationsNode;
			System.IFormatProvider oFormat = System.Globalization.CultureInfo.InvariantCulture;
			
			// Get the culture info
			XmlNode oTemp = doc.DocumentElement.FirstChild;
			try
			{
				for (int i = 0; i < oTemp.Attributes.Count; i++)
				{
					if (oTemp.Attributes[i].Name == "CultureInfo")
					{
						oFormat = new System.Globalization.CultureInfo(oTemp.Attributes[i].Value,true);
					}
				 
				}

			}
			catch
			{}

			// On an XmlDocument this matches only when the root element is named Assemblies; any
			// other root yields an empty list, not an error.
			AssembliesNode = doc.SelectSingleNode("Assemblies");
			if(AssembliesNode != null)
			{
				// Loop through assemblies
				foreach(System.Xml.XmlNode AsmNode in AssembliesNode.ChildNodes)
				{
					oSa = new SubAssembly();
					Node = AsmNode.SelectSingleNode("AssemblyName");
					oSa.Name = GetAttrValue(Node,0);
					Node = AsmNode.SelectSingleNode("ReportField1");
					oSa.ReportField1 = GetAttrValue(Node,0);	// Aliasname
					Node = AsmNode.SelectSingleNode("ReportField2");
					oSa.ReportField2 = GetAttrValue(Node,0);
					Node = AsmNode.SelectSingleNode("ReportField3");
					oSa.ReportField3 = GetAttrValue(Node,0);	// Alias qty
					Node = AsmNode.SelectSingleNode("ReportField4");
					oSa.ReportField4 = GetAttrValue(Node,0);
					WorkStationsNode = AsmNode.SelectSingleNode("Workcenters");
					oSa.WorkCenterSteps = new WorkstationList();
					// Without a Workcenters element the sub-assembly still gets an empty step
					// list, so LoadRoutings can iterate it.
					if(WorkStationsNode != null)
					{
						// Loop through workstations/workcenters
						foreach(System.Xml.XmlNode WsNode in WorkStationsNode.ChildNodes)
						{
							oWS = new Workstation();
							Node = WsNode.SelectSingleNode("WorkcenterID");
							// ID is parsed with Convert.ToInt32 under the current culture, while
							// the two capacities below use oFormat.
							oWS.ID = System.Convert.ToInt32(GetAttrValue(Node,0));
							Node = WsNode.SelectSingleNode("WorkcenterName");
							oWS.Name = GetAttrValue(Node,0);
							Node = WsNode.SelectSingleNode("MaxCapacity");
							oWS.MaxCapacity = (double)System.Convert.ToDouble(GetAttrValue(Node,0),oFormat);
							Node = WsNode.SelectSingleNode("UsedCapacity");
							oWS.CapacityUsed = (double)System.Convert.ToDouble(GetAttrValue(Node,0),oFormat);
							oSa.WorkCenterSteps.Add( oWS);
						}
					}
					oReturn.Add(oSa);
				}
			}

			return oReturn;
		}
		
		/// <summary>
		/// Builds glass BOM lists from each window's groups: when a Glass group and a Question and
		/// Answers group have both been seen, in either order, one list is made with the Q&amp;A
		/// items first and the glass items after. If any glass item carries one of the bottom-glass
		/// names, that list is split into two entries instead of one.
		/// </summary>
		private ArrayList LoadGlassBOM(XmlDocument doc, string lineitemid)
		{
			// Out bound dataset
			ArrayList oReturn = new ArrayList();
			BOMItemList oBillOfMaterials;
			BOMItem oBom;
			Instruction oInstruction;
			MBOMItem oMBom;

			// Temp Vars
			System.Xml.XmlNode Node;
			System.Xml.XmlNode GroupsNode, WindowsNode;
			System.Xml.XmlNode InstructionsNode;
			System.Xml.XmlNode MBOMItemsNode;
			// The root element must be LineItemBOM; otherwise an empty list is returned.
			System.Xml.XmlNode BOMNode = doc.SelectSingleNode("LineItemBOM");
			if (BOMNode != null)
			{
				WindowsNode = BOMNode.SelectSingleNode("Windows");
				if (WindowsNode != null)
				{
					foreach(System.Xml.XmlNode WindowNode in WindowsNode.ChildNodes)
					{
						GroupsNode = WindowNode.SelectSingleNode("BOMGroups");
						if(GroupsNode != null)
						{
							bool bIsSplit = false;
							System.Xml.XmlNode BottomGlass = null;
							System.Xml.XmlNode OtherItems = null;
							foreach(System.Xml.XmlNode GroupNode in GroupsNode.ChildNodes)
							{
								Node = GroupNode.SelectSingleNode("Name");
								// The group name is the first attribute of its Name child and is
								// compared case-sensitively with the two literal group names;
								// groups with other names are skipped.
								string BOMGroupName = GetAttrValue(Node,0);
								if(Node != null && BOMGroupName == "Glass")
								{
									BottomGlass = GroupNode.SelectSingleNode("BomItems");
								}
								else if(Node != null && BOMGroupName == "Question and Answers")
								{
									OtherItems = GroupNode.SelectSingleNode("BomItems");
								}
								// Checked after every group, so a list is produced as soon as the
								// second member of a pair arrives.
								if(BottomGlass != null && OtherItems != null)
								{
									oBillOfMaterials = new BOMItemList();
									foreach(System.Xml.XmlNode BOMItemNode in OtherItems.ChildNodes)
									{
										oBom = new BOMItem();
										Node = BOMItemNode.SelectSingleNode("Name");
										oBom.BOMName = GetAttrValue(Node,0);
										Node = BOMItemNode.SelectSingleNode("Value");
										oBom.BOMValue = GetAttrValue(Node,0);
										oBom.Instructions = new InstructionList();
										InstructionsNode = BOMItemNode.SelectSingleNode("Instructions");
										if(InstructionsNode != null)
										{
											foreach(System.Xml.XmlNode InstNode in InstructionsNode.ChildNodes)
											{
												oInstruction = new Instruction();
												Node = InstNode.SelectSingleNode("Name");
												oInstruction.Name = GetAttrValue(Node,0);
												Node = InstNode.SelectSingleNode("Value");
												oInstruction.Value = GetAttrValue(Node,0);
												oBom.Instructions.Add(oInstruction);
											}
										}
										oBom.MBOM = new MBOMItemList();
										MBOMItemsNode = BOMItemNode.SelectSingleNode("MBomItems");
										if (MBOMItemsNode != null)
										{
											// Enumerating an XmlNode walks its child nodes, so
											// every child of MBomItems is read as one entry.
											foreach(System.Xml.XmlNode MBomNode in  MBOMItemsNode)
											{
												oMBom = new MBOMItem();
												Node = MBomNode.SelectSingleNode("ID");
												oMBom.MBOMID = GetAttrValue(Node,0);
												Node = MBomNode.SelectSingleNode("Value");
												oMBom.MBOMValue = System.Convert.ToDouble(GetAttrValue(Node,0));
												oBom.MBOM.Add(oMBom);
											}
										}
										oBillOfMaterials.Add(oBom);
									}
									foreach (System.Xml.XmlNode BOMItemNode in BottomGlass.ChildNodes)
									{
										oBom = new BOMItem();
										Node = BOMItemNode.SelectSingleNode("Name");
										oBom.BOMName = GetAttrValue(Node,0);
										Node = BOMItemNode.SelectSingleNode("Value");
										oBom.BOMValue = GetAttrValue(Node,0);
										oBom.Instructions = new InstructionList();
										InstructionsNode = BOMItemNode.SelectSingleNode("Instructions");
										if(InstructionsNode != null)
										{
											foreach(System.Xml.XmlNode InstNode in InstructionsNode.ChildNodes)
											{
												oInstruction = new Instruction();
												Node = InstNode.SelectSingleNode("Name");
												oInstruction.Name = GetAttrValue(Node,0);
												Node = InstNode.SelectSingleNode("Value");
												oInstruction.Value = GetAttrValue(Node,0);
												oBom.Instructions.Add(oInstruction);
											}
										}
										oBom.MBOM = new MBOMItemList();
										MBOMItemsNode = BOMItemNode.SelectSingleNode("MBomItems");
										if (MBOMItemsNode != null)
										{
											foreach(System.Xml.XmlNode MBomNode in  MBOMItemsNode)
											{
												oMBom = new MBOMItem();
												Node = MBomNode.SelectSingleNode("ID");
												oMBom.MBOMID = GetAttrValue(Node,0);
												Node = MBomNode.SelectSingleNode("Value");
												oMBom.MBOMValue = System.Convert.ToDouble(GetAttrValue(Node,0));
												oBom.MBOM.Add(oMBom);
											}
										}
										// Any one of these six names marks the window as having a
										// separate bottom glass.
										if(oBom.BOMName == "Glass Bottom Height"||
											oBom.BOMName == "Glass Bottom Width"||
											oBom.BOMName == "Glass Bottom Overall Thickness"||
											oBom.BOMName == "Glass Bottom"||
											oBom.BOMName == "Swiggle Bottom"||
											oBom.BOMName == "Bottom Glass Type")
										{
											bIsSplit = true;
										}
										oBillOfMaterials.Add(oBom);
									}

									if(!bIsSplit)
									{
										oReturn.Add(oBillOfMaterials);
									}
									else
									{
										BOMItemList TopBillOfMaterials = new BOMItemList();
										BOMItemList BottomBillOfMaterials= oBillOfMaterials;
										TopBillOfMaterials = BottomBillOfMaterials.CloneMe();
										// The list named Bottom drops the six bottom-named entries
										// and so keeps the top glass data; the list named Top,
										// made by CloneMe, drops the six top-named entries. For
										// example, items [Q1, Glass Top, Glass Bottom] give Bottom
										// = [Q1, Glass Top] and Top = [Q1, Glass Bottom].
										for (int i = 0; i < BottomBillOfMaterials.Count; i++)
										{
											BOMItem oItem = BottomBillOfMaterials[i];
											if(oItem.BOMName == "Glass Bottom Height"||
												oItem.BOMName == "Glass Bottom Width"||
												oItem.BOMName == "Glass Bottom Overall Thickness"||
												oItem.BOMName == "Glass Bottom"||
												oItem.BOMName == "Swiggle Bottom"||
												oItem.BOMName == "Bottom Glass Type")
											{
												BottomBillOfMaterials.Remove(oItem);
												// Stepping back after Remove keeps the element that
												// shifted into slot i from being skipped.
												i--;
											}
										}
										for (int i = 0; i < TopBillOfMaterials.Count; i++)
										{
											BOMItem oItem = TopBillOfMaterials[i];
											if(oItem.BOMName == "Glass Top Height"||
												oItem.BOMName == "Glass Top Width"||
												oItem.BOMName == "Glass Top Overall Thickness"||
												oItem.BOMName == "Glass Top"||
												oItem.BOMName == "Swiggle Top"||
												oItem.BOMName == "Top Glass Type")
											{
												TopBillOfMaterials.Remove(oItem);
												i--;
											}
										}
										// Bottom is added before Top, so a split window
										// contributes two consecutive entries in that order.
										oReturn.Add(BottomBillOfMaterials);
										oReturn.Add(TopBillOfMaterials);
										bIsSplit = false;
									}
									// Cleared so a later Glass and Question and Answers pair in
									// the same window starts a new list instead of reusing these
									// nodes.
									BottomGlass = null;
									OtherItems = null;
								}
							}
						}
					}
				}
			}
			return oReturn;
		}

		/// <summary>
		/// Flattens BOM items into one list: first those under CommonBOMGroups, then those in every
		/// window's BOMGroups, including the Glass and Question and Answers groups that
		/// LoadGlassBOM also reads, so those items appear in both BOM and GlassBOM.
		/// </summary>
		private BOMItemList LoadBillOfMaterials(XmlDocument doc, string lineitemid)
		{
			// Out bound dataset
			BOMItemList oReturn = new BOMItemList();
			BOMItem oBom;
			MBOMItem oMBom;
			Instruction oInstruction;

			// Temp Vars
			System.Xml.XmlNode Node, GroupsNode, WindowsNode;
			System.Xml.XmlNode BOMItemsNode;
			System.Xml.XmlNode InstructionsNode;
			System.Xml.XmlNode MBOMItemsNode;
			System.Xml.XmlNode BOMNode = doc.SelectSingleNode("LineItemBOM");
			if (BOMNode != null)
			{
				GroupsNode = BOMNode.SelectSingleNode("CommonBOMGroups");
				if(GroupsNode != null)
				{
					foreach(System.Xml.XmlNode GroupNode in GroupsNode.ChildNodes)
					{
						// Common groups use the element name BOMItems while window groups use
						// BomItems; XPath names are case-sensitive, so only the matching case is
						// read.
						BOMItemsNode = GroupNode.SelectSingleNode("BOMItems");
						if(BOMItemsNode != null)
						{
							foreach(System.Xml.XmlNode BOMItemNode in BOMItemsNode.ChildNodes)
							{
								oBom = new BOMItem();
								Node = BOMItemNode.SelectSingleNode("Name");
								oBom.BOMName = GetAttrValue(Node,0);
								Node = BOMItemNode.SelectSingleNode("Value");
								oBom.BOMValue = GetAttrValue(Node,0);
								oBom.Instructions = new InstructionList();
								InstructionsNode = BOMItemNode.SelectSingleNode("Instructions");
								if(InstructionsNode != null)
								{
									foreach(System.Xml.XmlNode InstNode in InstructionsNode.ChildNodes)
									{
										oInstruction = new Instruction();
										Node = InstNode.SelectSingleNode("Name");
										oInstruction.Name = GetAttrValue(Node,0);
										Node = InstNode.SelectSingleNode("Value");
										oInstruction.Value = GetAttrValue(Node,0);
										oBom.Instructions.Add(oInstruction);
									}
								}
								oBom.MBOM = new MBOMItemList();
								// Common items read their MBOM entries from MBOMItems.
								MBOMItemsNode = BOMItemNode.SelectSingleNode("MBOMItems");
								if (MBOMItemsNode != null)
								{
									foreach(System.Xml.XmlNode MBomNode in  MBOMItemsNode)
									{
										oMBom = new MBOMItem();
										Node = MBomNode.SelectSingleNode("ID");
										oMBom.MBOMID = GetAttrValue(Node,0);
										Node = MBomNode.SelectSingleNode("Value");
										oMBom.MBOMValue = System.Convert.ToDouble(GetAttrValue(Node,0));
										oBom.MBOM.Add(oMBom);
									}
								}
								oReturn.Add(oBom);
							}
						}
					}
				}
				
				// Windows are read even when CommonBOMGroups is missing.
				WindowsNode = BOMNode.SelectSingleNode("Windows");
				if(WindowsNode != null)
				{
					foreach(System.Xml.XmlNode WindowNode in WindowsNode.ChildNodes)
					{
						GroupsNode = WindowNode.SelectSingleNode("BOMGroups");
						if(GroupsNode != null)
						{
							foreach(System.Xml.XmlNode GroupNode in GroupsNode.ChildNodes)
							{
								BOMItemsNode = GroupNode.SelectSingleNode("BomItems");
								if(BOMItemsNode != null)
								{
									foreach(System.Xml.XmlNode BOMItemNode in BOMItemsNode.ChildNodes)
									{
										oBom = new BOMItem();
										Node = BOMItemNode.SelectSingleNode("Name");
										oBom.BOMName = GetAttrValue(Node,0);
										Node = BOMItemNode.SelectSingleNode("Value");
										oBom.BOMValue = GetAttrValue(Node,0);
										oBom.Instructions = new InstructionList();
										InstructionsNode = BOMItemNode.SelectSingleNode("Instructions");
										if(InstructionsNode != null)
										{
											foreach(System.Xml.XmlNode InstNode in InstructionsNode.ChildNodes)
											{
												oInstruction = new Instruction();
												Node = InstNode.SelectSingleNode("Name");
												oInstruction.Name = GetAttrValue(Node,0);
												Node = InstNode.SelectSingleNode("Value");
												oInstruction.Value = GetAttrValue(Node,0);
												oBom.Instructions.Add(oInstruction);
											}
										}
										oBom.MBOM = new MBOMItemList();
										// Here MBOM entries are looked up as MBomItems, like the
										// glass BOM and unlike the MBOMItems used for common items.
										// Only the exact case matches.
										MBOMItemsNode = BOMItemNode.SelectSingleNode("MBomItems");
										if (MBOMItemsNode != null)
										{
											foreach(System.Xml.XmlNode MBomNode in  MBOMItemsNode)
											{
												oMBom = new MBOMItem();
												Node = MBomNode.SelectSingleNode("ID");
												oMBom.MBOMID = GetAttrValue(Node,0);
												Node = MBomNode.SelectSingleNode("Value");
												oMBom.MBOMValue = System.Convert.ToDouble(GetAttrValue(Node,0));
												oBom.MBOM.Add(oMBom);
											}
										}
										oReturn.Add(oBom);
									}
								}
							}
						}
					}
				}
			}
			return oReturn;
		}
		/// <summary>
		/// Pairs a Guid with a brand list, holding both in public fields with an empty constructor.
		/// </summary>
		private class MissingPKBrandInformation
		{
			public Guid PKVersion;
			public CPBrandList MissingBrands;
			public MissingPKBrandInformation()
			{}
		}
		#endregion
	
	}
}
