using System;
using System.Collections;
using System.Xml;
using TormeVex.Scheduling;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// BrateRo provides the core functionality for the report server's connection to the ProductionRun
	/// objects that live in the Scheduler.Service.RemoteObjects and to the corresponding Configurator objects that
	/// live in the Scheduler.ConfiguratorCallInterfaces project.
	/// </summary>
	public class BrateRo : IDataProvider
	{
		//--------------------
		// Constructors
		//--------------------
		public BrateRo()
		{
		}

		//--------------------
		// Methods
		//--------------------

		

		/// <summary>
		/// Here we establish the basic data connections that IDataProvider will use
		/// </summary>
		/// <param name="oCC"></param>
		/// <param name="oDA"></param>
		public void Initialize(CallParadigm oCC, BaseDataAccess oDA, SchedulerConfiguration Configuration)
		{
			// Stores the collaborators that every later call relies on. None of the filter, sort
			// or report methods checks these fields for null, so Initialize must run before a
			// report is generated.
			m_oCC = oCC;
			m_oDA = oDA;
			m_oConfig = Configuration;
			// Each Initialize starts with an empty sort list and no IG filter, so those settings
			// from a previous run do not carry over. The workstation filter is not reset here and
			// keeps whatever value it was last given.
			m_oSortOrder = new ArrayList();
			m_eFilter = ReportFilter.None;
		}


		/// <summary>
		/// Release any temporary resources so that we don't have a leak.
		/// </summary>
		public void ReleaseTempResources()
		{
			// After this call, RunData and SortOrder must be set again before another report.
			// SortOrders enumerates m_oSortOrder, and the report methods read m_oWorkOrders,
			// without testing either for null, so a NullReferenceException follows otherwise.
			m_oWorkOrders = null;
			m_oRun = null;
			m_oSortOrder = null;
		}
		#region Production run data
		/// <summary>
		/// The production run to be processed
		/// </summary>
		public ProductionRun RunData
		{
			set 
			{ 
				// Setting the run also replaces the working order list, so any filtering or
				// sorting done on the previous run's list is discarded.
				m_oRun = value;
			
				// now copy the workorder collection into our local pointer.
				if (m_oRun != null)
				{
					// Orders must actually be a WorkOrderList, or this cast throws
					// InvalidCastException. A reference cast does not copy, so m_oWorkOrders
					// refers to the very object Orders returned until SortOrders or a report
					// method assigns a different list.
					m_oWorkOrders = (WorkOrderList)m_oRun.Orders;
				}
				else
				{
					// A null run also clears the working list, so no orders from an earlier run
					// can be reported without a run.
					m_oWorkOrders = null;
				}
			}
			get 
			{ 
				return m_oRun; 
			}
		}

		#endregion

		#region Sorting and filtering
		/// <summary>
		/// User defined search criteria
		/// </summary>
		public ArrayList SortOrder
		{
			// Expects an ArrayList of SortBy values, which SortOrders applies in list order. Any
			// other element type makes the foreach cast in SortOrders throw InvalidCastException,
			// and assigning null makes SortOrders throw NullReferenceException.
			set { m_oSortOrder = value; }
		}

		/// <summary>
		/// User defined Workcenter to report on
		/// </summary>
		public string WorkstationFilter
		{
			// An order survives FilterWorkOrdersByWorkcenter only if one of its routing steps has
			// a Workstation name exactly equal to this string, compared case-sensitively. A null
			// or empty value turns the workcenter filter off entirely.
			set { m_sWorkstationFilter = value; }
		}

		/// <summary>
		/// User defined IG Type Filter
		/// </summary>
		public ReportFilter Filter
		{
			// ReportFilter.None turns the IG filter off. Top, Bottom, Fixed and Normal keep only
			// the orders of that class, as FilterWorkOrdersByIGFilter works it out from each
			// order's Series, Unit and Glass Position BOM items.
			set { m_eFilter = value; }
		}

		/// <summary>
		/// Method to Sort the List of work orders
		/// </summary>
		private void SortOrders()
		{
			// Clearing first means that only the columns added below take part in this sort, even
			// when the same list object was sorted before.
			m_oWorkOrders.ClearSortOrder();
			// Reused by each BOM-based sort. The list holds the BOM item names that a
			// clsSortByBomItem or clsSortByBomItemDesc comparer is built with, with several names
			// where the BOM uses separate whole, top, bottom or fixed variants of one item.
			ArrayList arrGlassOptions;

			// now loop through the selected options and generate the sorted list
			foreach (SortBy eSort in m_oSortOrder)
			{				
				// Each SortBy value adds one column, in the order the values appear in
				// m_oSortOrder. Plain work order fields use static comparers on WorkOrder, while
				// BOM-based keys build a clsSortByBomItem for ascending or a clsSortByBomItemDesc
				// for descending order from a name list.
				switch (eSort)
				{
					case SortBy.AscFamily:
					
						// Family sorts by glass type and lists the whole-glass name together with
						// the top and bottom variants. These are the same three names that
						// GenerateGlassXML folds into its GlassType column.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Type");
						arrGlassOptions.Add("Top Glass Type");
						arrGlassOptions.Add("Bottom Glass Type");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;
					
					case SortBy.AscItemNumber:
					
						// Item number, sales order number, ship date, shipping branch and work
						// order number sort on work order fields through ready-made comparers, so
						// no name list is needed.
						m_oWorkOrders.AddSortColumn(WorkOrder.SortByItemNumber);

						break;

					case SortBy.AscSalesOrderNumber:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortBySalesOrderNumber);

						break;

					case SortBy.AscSeries:

						// Series is a single BOM item name. It is also one of the names
						// FilterWorkOrdersByIGFilter reads.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Series");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.AscShipDate:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortByShipDate);

						break;

					case SortBy.AscShippingBranch:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortByShippingBranch);

						break;

					case SortBy.AscSwiggle:

						// Lists the four swiggle names, the same ones that GenerateGlassXML writes
						// into its single Swiggle column.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Swiggle");
						arrGlassOptions.Add("Swiggle Top");
						arrGlassOptions.Add("Swiggle Bottom");
						arrGlassOptions.Add("Swiggle Fixed");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.AscWorkorderNumber:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortByWorkOrderNumber);

						break;

					case SortBy.AscGlassPosition:

						// Glass Position is added by SetupGlassReport only to the pieces of split
						// windows, with the value Top or Bottom. Whole-glass work orders carry no
						// item of this name.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Position");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.DescFamily:

						// Same three glass type names as the ascending case, in descending order.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Type");
						arrGlassOptions.Add("Top Glass Type");
						arrGlassOptions.Add("Bottom Glass Type");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;
					
					case SortBy.DescItemNumber:

						// Descending counterparts of the plain field sorts use the Desc variants
						// of the same comparers.
						m_oWorkOrders.AddSortColumn(WorkOrder.SortByItemNumberDesc);

						break;

					case SortBy.DescSalesOrderNumber:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortBySalesOrderNumberDesc);

						break;

					case SortBy.DescSeries:

						// Descending sort by the single Series item.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Series");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;

					case SortBy.DescShipDate:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortByShipDateDesc);

						break;

					case SortBy.DescShippingBranch:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortByShippingBranchDesc);

						break;

					case SortBy.DescSwiggle:

						// Descending sort over the same four swiggle names as the ascending case.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Swiggle");
						arrGlassOptions.Add("Swiggle Top");
						arrGlassOptions.Add("Swiggle Bottom");
						arrGlassOptions.Add("Swiggle Fixed");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;

					case SortBy.DescWorkorderNumber:

						m_oWorkOrders.AddSortColumn(WorkOrder.SortByWorkOrderNumberDesc);

						break;

					case SortBy.DescGlassPosition:
						// Descending sort by the Glass Position item, which exists only on split
						// pieces.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Position");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;

					case SortBy.AscGrille:

						// Grille Type is the only grille name used for sorting; pattern, color and
						// division items play no part in it.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Grille Type");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.DescGrille:

						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Grille Type");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;

					case SortBy.AscGlassSort:

						// SetupGlassReport sets Glass Sort to Top or Bottom only for the pieces of
						// Series 40 Single Hung Operating windows, and to an empty value
						// otherwise. This column therefore gives those pieces keys distinct from
						// every other work order.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Sort");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.DescGlassSort:

						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Sort");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;

					case SortBy.AscGlassThickness:

						// Thickness lists the whole, top and bottom names, matching the names that
						// GenerateGlassXML folds into its GlassThickness column.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Thickness");
						arrGlassOptions.Add("Glass Top Thickness");
						arrGlassOptions.Add("Glass Bottom Thickness");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.DescGlassThickness:
	
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Thickness");
						arrGlassOptions.Add("Glass Top Thickness");
						arrGlassOptions.Add("Glass Bottom Thickness");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;

					case SortBy.AscGlassArea:

						// Area lists the whole, top and bottom names, matching the GlassArea
						// column of the glass report.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Area");
						arrGlassOptions.Add("Glass Top Area");
						arrGlassOptions.Add("Glass Bottom Area");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItem(arrGlassOptions));

						break;

					case SortBy.DecGlassArea:

						// Descending counterpart of AscGlassArea, built from the same three names.
						arrGlassOptions = new ArrayList();
						arrGlassOptions.Add("Glass Area");
						arrGlassOptions.Add("Glass Top Area");
						arrGlassOptions.Add("Glass Bottom Area");
						m_oWorkOrders.AddSortColumn(new WorkOrder.clsSortByBomItemDesc(arrGlassOptions));

						break;
				
					// A SortBy value with no case here adds no column, so it leaves the order
					// unchanged and does not raise an error.
					default :
						// no sorting
						break;

				}


			}
			// The result of SortMe is assigned back, so every later step reads the list SortMe
			// returned. With an empty m_oSortOrder this line still runs, after ClearSortOrder has
			// left no sort columns.
			m_oWorkOrders = m_oWorkOrders.SortMe();
		}

		
		/// <summary>
		/// Helper method to manage the various filters we need to perform on the dataset
		/// </summary>
		public void FilterOrders()
		{
			// are we filtering by workcenter
			if (m_sWorkstationFilter != null && m_sWorkstationFilter.Length > 0)
			{
				// The workcenter filter runs first. It loads and unloads routings for each order,
				// whereas the IG filter after it reads only BOM items already on the orders.
				FilterWorkOrdersByWorkcenter();
			}
			// are we filtering by IG Type
			if (m_eFilter != ReportFilter.None)
			{
				// The IG filter tests for None again itself, so this check only avoids an extra
				// call.
				FilterWorkOrdersByIGFilter();
			}
		}
		#endregion


		/// <summary>
		/// Method to write the MBS report, filtering and sorting the work orders first
		/// </summary>
		/// <param name="Path">File name will include the path</param>
		public void GenerateMBSReportXML(string Path)
		{
			
			// first we filter the work orders so the query is smaller.
			FilterOrders();

			// now sort the list;
			SortOrders();

			// finally write the report
			GenerateGenericXML(Path);
		}

		/// <summary>
		/// Method to update the glass report, mehod will convert the MBS report into a 
		/// glass report so the filtering and sorting can be completed with the same method
		/// </summary>
		/// <param name="Path">File name will include the path</param>
		public void GenerateGlassReportXML(string Path)
		{
			// The clone is taken before SetupGlassReport replaces the working list. Once the glass
			// file is written, the unsplit orders are put back, so a later MBS or custom item
			// report still sees one work order per line item.
			WorkOrderList woClone = m_oWorkOrders.CloneMe();
				
			// this view should not have sub assemblies - otherwise there will be duplicate records
			// transform data to create single unit work orders for each window
			m_oWorkOrders = SetupGlassReport();
			// first we filter the work orders so the query is smaller.
			FilterOrders();
			// now sort the list;
			SortOrders();

			// GenerateGlassXML writes from the BOM items that SetupGlassReport attached and never
			// calls LoadBOM. This is why the flattening has to run before filtering, sorting and
			// writing.
			GenerateGlassXML(Path);
			// Restores the list saved above, so the glass filters and sorting leave no lasting
			// change to the working list.
			m_oWorkOrders = woClone;
		}
		/// <summary>
		/// Method to update the custom item report
		/// </summary>
		/// <param name="Path">File name will include the path</param>
		public void GenerateCustomItemsReportXML(string Path)
		{
			// we do not yet apply filtering and sorting for this report
			// filter non configured line items
			WorkOrderList woClone = m_oWorkOrders.CloneMe();
			// Removes every order whose ConfiguratorType is not NorDERCUSTOM, so only custom line
			// items are in the working list while the file is written.
			FilterNonCustomLineItems();
			GenerateCustomItemsXML(Path);
			// Restores the full list, because FilterNonCustomLineItems removed the non-custom
			// orders from m_oWorkOrders itself.
			m_oWorkOrders = woClone;
		}

		/// <summary>
		/// Use this method to define a cleaned  up  WO collection for the glass report.
		/// 
		/// The following WO elements are reset so that
		/// the sorting and filtering will work on the clone and not the primary data structure
		///		WO.ID
		///		WO.Position
		///		WO.bom .. .. (now reset bom + mbom + glassbom);
		/// </summary>
		public WorkOrderList SetupGlassReport()
		{
			// Builds a new list rather than editing m_oWorkOrders, so the caller decides whether
			// to replace the working list with it. Each line item contributes zero or more
			// entries: one per whole-glass window or one per selected glass piece of a split
			// window.
			WorkOrderList oGlassReportOrders = new WorkOrderList();
			XmlDocument oDoc;
			XmlNode oNode, oWindowsNode, oBomGroupsNode, oBomGroupNode;
			
			// These keep the last group of each name found. They are reset for each window, so a
			// window without a group has none.
			XmlNode oHighEndBomItems = null;
			XmlNode oQuestionsAnswersBomItems = null;
			XmlNode oGlassBomItems = null;
			XmlNode oGrillesBomItems = null;
			
			// query the BOM table for this workorder
			for( int iWO = 0 ; iWO < m_oWorkOrders.Count ; iWO ++)
			{
				// Orders are read by index from the current working list, so SetupGlassReport
				// should run before any filtering meant for the flattened entries.
				WorkOrder oWorkOrder = m_oWorkOrders[ iWO ];
				// we only handle Window line items , not doors, skylights, sidelights, etc...
				if (oWorkOrder.ConfiguratorType == TormeVex.ConfiguratorTypes.NorDERWINDOW)
				{

				// We need to clear the loaded bom so that this structure is empty 
				// when we load the boms for each of the line items selected below.
				oWorkOrder.UnloadBillOfMaterials();
					// A new document for each line item keeps nodes from one BOM out of the next.
					// UnloadBillOfMaterials above acts on the order in m_oWorkOrders itself, not
					// on a clone.
					oDoc = new XmlDocument();
					// The data-access layer serves as a store of BOM XML keyed by line item ID.
					// Only when it returns null or an empty string is the configurator asked, and
					// whatever the configurator returns is saved under the same key, even if that
					// result is empty as well.
					string sBomXml = m_oDA.GetBOMForLineItem(oWorkOrder.LineItemID.ToString());
					if ( sBomXml == null || sBomXml.Length == 0)
					{
						sBomXml = m_oCC.GetBOMFromConfigurator( oWorkOrder);
						m_oDA.SaveBOMXml( oWorkOrder.LineItemID.ToString(), sBomXml);
					}

					// A line item whose XML is still null or empty after both sources yields no
					// work orders at all.
					if (sBomXml != null && sBomXml.Length > 0)
					{
						// Expected shape: a LineItemBOM root with a Windows child whose children
						// are windows. Each window has BOMGroups, each group has a Name and a
						// BomItems list, and each item has a Name, a Value and, for glass items,
						// an MBomItems list. LoadXml throws XmlException on malformed text, and a
						// document without LineItemBOM leaves oNode null, so the next line throws.
						oDoc.LoadXml( sBomXml );	
						oNode = oDoc.SelectSingleNode("LineItemBOM");			
						oWindowsNode = oNode.SelectSingleNode("Windows");
					
						// Positions are numbered per line item, starting at 0, across all of its
						// windows and pieces. For example, a line item with a whole-glass window
						// followed by a split window gets positions 0, 1 and 2.
						int iPosition = 0;
						if (oWindowsNode != null)
						{
							// Each child node of Windows counts as one window, taken in document
							// order.
							for(int iWindow = 0 ; iWindow < oWindowsNode.ChildNodes.Count; iWindow++)
							{
							
							
								XmlNode oWindowNode = oWindowsNode.ChildNodes[iWindow];
								oHighEndBomItems = null;
								oQuestionsAnswersBomItems = null;
								oGlassBomItems = null;
								oGrillesBomItems = null;
								
								// A window without BOMGroups keeps all four group references null.
								// It then takes the whole-glass path and produces one work order
								// with an empty BOM.
								oBomGroupsNode = oWindowNode.SelectSingleNode("BOMGroups");
								if (oBomGroupsNode != null)
								{
									// just need to do this once
									foreach(XmlNode oNode1 in oBomGroupsNode.ChildNodes)
									{
										// find the name
										oBomGroupNode = oNode1.SelectSingleNode("Name");
										// get the string name
										if (oBomGroupNode != null)
										{
											// GetAttrValue reads the first attribute of the Name
											// element, so the group name must be that element's
											// first attribute. A Name element with no attributes
											// ends in a NullReferenceException.
											string sGroupName = GetAttrValue(oBomGroupNode, 0);
											if ((sGroupName != null))
											{
												// Matching is exact and case-sensitive. Both
												// spellings of the questions group go to the same
												// variable, and an unknown group name is ignored. If
												// a window repeats a group name, the later group
												// replaces the earlier one.
												switch (sGroupName)
												{
													case "High End":
													{
														oHighEndBomItems = oNode1.SelectSingleNode("BomItems");
														break;
													}
													case "Question and Answers":
													{
														oQuestionsAnswersBomItems = oNode1.SelectSingleNode("BomItems");
														break;
													}
													case "Questions & Answers":
													{
														oQuestionsAnswersBomItems = oNode1.SelectSingleNode("BomItems");
														break;
													}
													case "Glass":
													{
														oGlassBomItems = oNode1.SelectSingleNode("BomItems");
														break;
													}
													case "Grilles":
													{
														oGrillesBomItems = oNode1.SelectSingleNode("BomItems");
														break;
													}
												}

											}
										}
									}

								}
								// test for presence of glass bom - if glass bom is part of the window  then we continue , that's expected
								// if glass bom is not part of the window, we need to create windows for top and bottom.
								

								bool bTopBottomGlass = false;
								// we still need to query the glass bom type  and see if its top and bottom or full glass.
								if (oGlassBomItems != null)
								{
									// The first glass item named Glass, Glass Top or Glass Bottom
									// decides the layout, because the loop breaks there. For
									// example, items Tint, Glass Top, Glass make the window split.
									// With none of those names present, the window is treated as
									// whole glass.
									foreach(XmlNode oGlassNode in oGlassBomItems.ChildNodes)
									{
										oBomGroupNode = oGlassNode.SelectSingleNode("Name");
										string sGlassItem = GetAttrValue(oBomGroupNode, 0);

										if (sGlassItem == "Glass")
										{
											bTopBottomGlass = false;
											break;
										}
										else if (sGlassItem == "Glass Top" || sGlassItem == "Glass Bottom")
										{
											bTopBottomGlass = true;
											break;
										}
								
									}
								}
								// check the replacement part location for top and bottom
								bool bReplacementPartLocation = false;						
								bool bTop = false;
								bool bBottom = false;
								if (oHighEndBomItems != null)
								{
									// Only the Value of the Replacement Part Location item
									// matters: Top selects the top piece, Bottom the bottom piece
									// and Pair both. Any other value still marks the item as
									// present but selects neither piece, so a split window then
									// yields no work orders.
									foreach(XmlNode oHighEndNode in oHighEndBomItems.ChildNodes)
									{
										oBomGroupNode = oHighEndNode.SelectSingleNode("Name");
										string sHighEndItem = GetAttrValue(oBomGroupNode, 0);
									
										if (sHighEndItem == "Replacement Part Location")
										{
											// If several Replacement Part Location items are
											// present, their selections add up, because the flags
											// are only ever set to true here.
											bReplacementPartLocation = true;
											// check to see if we need to take one ,one or both locations
											XmlNode oPartLocation = oHighEndNode.SelectSingleNode("Value");
											sHighEndItem = GetAttrValue(oPartLocation, 0);
											switch (sHighEndItem)
											{
												case "Top":
												{
													bTop = true;
													break;
												}
												case "Bottom":
												{
													bBottom = true;
													break;
												}
												case "Pair":
												{
													bTop = true;
													bBottom = true;
													break;
												}
													
											}
										
										}
									}
								}


								// create a new workorder for this window and add it to the temporary collection
								if (bTopBottomGlass == false)
								{
									// Whole-glass window: one work order, copied from the line
									// item's order and given the next position, collects every
									// item of all four groups in the order High End, questions,
									// glass, grilles.
									WorkOrder oWindowWorkOrder = oWorkOrder.CloneMe();
									oWindowWorkOrder.Position = iPosition++;
									
									// We need to clear the boms - not just one of them - so that this structure is empty 
									// when we load each of the boms for this line item.
									oWindowWorkOrder.BOM.Clear();
									oWindowWorkOrder.MBOM.Clear();
									oWindowWorkOrder.GlassBOM.Clear();

									// high end options
									if (oHighEndBomItems != null)
									{
										// Items are copied as flat name/value pairs, and the group
										// they came from is not recorded. Later lookups by name
										// therefore cannot tell a High End item from a question
										// item with the same name.
										foreach(XmlNode oHighEndNode in oHighEndBomItems.ChildNodes)
										{
											oBomGroupNode = oHighEndNode.SelectSingleNode("Name");
											XmlNode oItemValue = oHighEndNode.SelectSingleNode("Value");
											BOMItem oBomItem = new BOMItem();
											oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
											oBomItem.BOMValue = GetAttrValue(oItemValue,0);
											oWindowWorkOrder.BOM.Add(oBomItem);			
										}
									}
					
									// question and answers
									if (oQuestionsAnswersBomItems != null)
									{
										foreach(XmlNode oQNANode in oQuestionsAnswersBomItems.ChildNodes)
										{
											oBomGroupNode = oQNANode.SelectSingleNode("Name");
											XmlNode oItemValue = oQNANode.SelectSingleNode("Value");
											BOMItem oBomItem = new BOMItem();
											oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
											oBomItem.BOMValue = GetAttrValue(oItemValue,0);
											oWindowWorkOrder.BOM.Add(oBomItem);
										}
									}
					
									// glass options
									if (oGlassBomItems != null)
									{
										// set up extra glass location and sort specifications
										BOMItem oBOMGlassLocation = new BOMItem();
										oBOMGlassLocation.BOMName = "Glass Position";
										oBOMGlassLocation.BOMValue = "";
										// The Glass Sort item is added with an empty value, so a
										// Glass Sort column sees every whole-glass window alike.
										// The split-window path instead sets Top or Bottom for
										// Series 40 single hung pieces.
										BOMItem oBOMGlassSort = new BOMItem();
										oBOMGlassSort.BOMName = "Glass Sort";
										oBOMGlassSort.BOMValue = "";
										oWindowWorkOrder.BOM.Add(oBOMGlassSort);


										foreach(XmlNode oGlassNode in oGlassBomItems.ChildNodes)
										{
							
											oBomGroupNode = oGlassNode.SelectSingleNode("Name");
											XmlNode oItemValue = oGlassNode.SelectSingleNode("Value");
											// Each glass item is expected to carry an MBomItems
											// child. The Count check below dereferences it without
											// a null test, so a glass item without one throws
											// NullReferenceException.
											XmlNode oMBomItems = oGlassNode.SelectSingleNode("MBomItems");
								
											BOMItem oBomItem = new BOMItem();
											oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
											oBomItem.BOMValue = GetAttrValue(oItemValue,0);
								

											/// handle mbom items
											if (oMBomItems.ChildNodes.Count > 0)
											{
												foreach(XmlNode childNode in oMBomItems.ChildNodes)
												{

													// get the mbomitem id
													XmlNode idnode = childNode.SelectSingleNode("ID");
													XmlNode valuenode = childNode.SelectSingleNode("Value");
										
													MBOMItem oMBom = new MBOMItem();
													oMBom.MBOMID = GetAttrValue(idnode,0);
													// The MBOM ID and value come from the first
													// attribute of the ID and Value elements.
													// double.Parse uses the current culture and throws
													// FormatException on text that is not a number,
													// which aborts the whole setup.
													oMBom.MBOMValue = double.Parse(GetAttrValue(valuenode,0));
													oBomItem.MBOM.Add(oMBom);

												}
											}
											// The BOM item is added only after its MBOM list is
											// filled. GenerateGlassXML later takes the ID of the
											// first MBOM entry under Glass, Glass Top or Glass
											// Bottom as its Glass column.
											oWindowWorkOrder.BOM.Add(oBomItem);

										}
									}

									// grille options
									if (oGrillesBomItems != null)
									{
										// Grille items are copied unchanged on the whole-glass
										// path; only the split path divides them between top and
										// bottom.
										foreach(XmlNode oGrillesNode in oGrillesBomItems.ChildNodes)
										{
										
											oBomGroupNode = oGrillesNode.SelectSingleNode("Name");
											XmlNode oItemValue = oGrillesNode.SelectSingleNode("Value");
											BOMItem oBomItem = new BOMItem();
											oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
											oBomItem.BOMValue = GetAttrValue(oItemValue,0);
											oWindowWorkOrder.BOM.Add(oBomItem);
										}
									}
									// One entry per whole-glass window is added to the returned
									// list.
									oGlassReportOrders.Add(oWindowWorkOrder);
								}
								else
								{
									// if the bottom/top item is true , then we need to test for the presence of the replacement part location item
									// if it does not exist, we copy the window btm/top per existing code file
									// if the replace part item does exist - top/bottom/pair - we only copy what's present
									for(int i = 0; i <= 1; i++)
									{
									
										// if the replace item does not exist , we copy the wo twice ONE TIME - one for top/ one for bottom
										// or if the replace part item does exist , the user has selected one - and we copy as necessary
										if (bReplacementPartLocation == false || ((bTop == true && i == 0) || (bBottom == true && i ==1)))
										{
									
											// Split window: pass i = 0 builds the top piece and i
											// = 1 the bottom piece. Without a Replacement Part
											// Location item both pieces are built; with one, only
											// the selected pieces are built. For example, the
											// value Bottom builds only i = 1, so this window adds
											// one work order.
											WorkOrder oWindowWorkOrder = oWorkOrder.CloneMe();

											// We need to clear the boms - not just one of them - so that this structure is empty 
											// when we load each of the boms for this line item.
											oWindowWorkOrder.BOM.Clear();
											oWindowWorkOrder.MBOM.Clear();
											oWindowWorkOrder.GlassBOM.Clear();

											// A position is taken only for pieces that are
											// actually built, so a skipped piece leaves no gap in
											// the numbering.
											oWindowWorkOrder.Position = iPosition++;
											// Series and Unit are picked up while the High End
											// items are copied, and they decide below whether this
											// piece gets a non-empty Glass Sort. If the High End
											// group is missing, both stay empty.
											string sSeries = "";
											string sUnit = "";

											if (oHighEndBomItems != null)
											{
												foreach(XmlNode oHighEndNode in oHighEndBomItems.ChildNodes)
												{
													oBomGroupNode = oHighEndNode.SelectSingleNode("Name");
													XmlNode oItemValue = oHighEndNode.SelectSingleNode("Value");
													BOMItem oBomItem = new BOMItem();
													oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
													oBomItem.BOMValue = GetAttrValue(oItemValue,0);
										
													// define position - top / bototm indicators
													if (oBomItem.BOMName == "Series")
													{
														sSeries = oBomItem.BOMValue;
													}
													if (oBomItem.BOMName =="Unit")
													{
														sUnit = oBomItem.BOMValue;
													}
													oWindowWorkOrder.BOM.Add(oBomItem);
												}
											}

											// question and answers
											if (oQuestionsAnswersBomItems != null)
											{
												foreach(XmlNode oQNANode in oQuestionsAnswersBomItems.ChildNodes)
												{
													oBomGroupNode = oQNANode.SelectSingleNode("Name");
													XmlNode oItemValue = oQNANode.SelectSingleNode("Value");
													BOMItem oBomItem = new BOMItem();
													oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
													oBomItem.BOMValue = GetAttrValue(oItemValue,0);
													oWindowWorkOrder.BOM.Add(oBomItem);
												}
											}

											// glass options
											if (i == 0)
											{
												// Every top piece gets Glass Position Top, which
												// FilterWorkOrdersByIGFilter and GenerateGlassXML
												// later read back by name.
												BOMItem oBOMGlassLocation = new BOMItem();
												oBOMGlassLocation.BOMName = "Glass Position";
												oBOMGlassLocation.BOMValue = "Top";
												oWindowWorkOrder.BOM.Add(oBOMGlassLocation);

												// Both sides are trimmed and lower-cased before
												// comparing. For example, ' series 40 ' with 'SINGLE
												// HUNG OPERATING' matches. Any other series or unit
												// gets an empty Glass Sort.
												if (sSeries.Trim().ToLower() == "Series 40".ToLower() && 
													sUnit.Trim().ToLower() == "Single Hung Operating".ToLower())
												{
													// we need to set a sort value that will force the top to the top of the work orders
													BOMItem oBOMGlassSort = new BOMItem();
													oBOMGlassSort.BOMName = "Glass Sort";
													oBOMGlassSort.BOMValue = "Top";
													oWindowWorkOrder.BOM.Add(oBOMGlassSort);
												}
												else
												{
													BOMItem oBOMGlassSort = new BOMItem();
													oBOMGlassSort.BOMName = "Glass Sort";
													oBOMGlassSort.BOMValue = "";
													oWindowWorkOrder.BOM.Add(oBOMGlassSort);
												}

												
											}
											else if (i == 1)
											{
												// Every bottom piece gets Glass Position Bottom, and
												// the same Series 40 single hung test decides its
												// Glass Sort value.
												BOMItem oBOMGlassLocation = new BOMItem();
												oBOMGlassLocation.BOMName = "Glass Position";
												oBOMGlassLocation.BOMValue = "Bottom";
												oWindowWorkOrder.BOM.Add(oBOMGlassLocation);
												
												if (sSeries.Trim().ToLower() == "Series 40".ToLower() && 
													sUnit.Trim().ToLower() == "Single Hung Operating".ToLower())
												{
													// we need to set a sort value that will force the bottom after the top in the work orders
													BOMItem oBOMGlassSort = new BOMItem();
													oBOMGlassSort.BOMName = "Glass Sort";
													oBOMGlassSort.BOMValue = "Bottom";
													oWindowWorkOrder.BOM.Add(oBOMGlassSort);
												}
												else
												{
													BOMItem oBOMGlassSort = new BOMItem();
													oBOMGlassSort.BOMName = "Glass Sort";
													oBOMGlassSort.BOMValue = "";
													oWindowWorkOrder.BOM.Add(oBOMGlassSort);
												}
											}
											if (oGlassBomItems != null)
											{
		
												foreach(XmlNode oGlassNode in oGlassBomItems.ChildNodes)
												{
													// Name, value and MBOM list are read up front for
													// every glass item, so the MBomItems rule above
													// holds on this path too.
													oBomGroupNode = oGlassNode.SelectSingleNode("Name");
													XmlNode oItemValue = oGlassNode.SelectSingleNode("Value");
													XmlNode oMBomItems = oGlassNode.SelectSingleNode("MBomItems");
													string sName = GetAttrValue(oBomGroupNode,0);
													// A Tempered item is not copied itself. Instead, the
													// glass items are searched again for Tempered
													// Location, whose value decides whether that item
													// goes onto this piece: Top Glass Only only onto the
													// top, Bottom Glass Only only onto the bottom, and
													// any other value onto both. Only the first Tempered
													// Location found is considered.
													if (sName == "Tempered")
													{
								
														// determine if this is fixed / top /bottom
														foreach(XmlNode oTemperedLocNode in oGlassBomItems.ChildNodes)
														{
															XmlNode oItemNode1 = oTemperedLocNode.SelectSingleNode("Name");
															XmlNode oItemValue1 = oTemperedLocNode.SelectSingleNode("Value");
															string sItemName1 = GetAttrValue(oItemNode1,0);
															string sItemValue1 = GetAttrValue(oItemValue1,0);

															if (sItemName1 == "Tempered Location")
															{
																bool bAddTempered = false;
																if (sItemValue1 == "Top Glass Only")
																{
																	if (i == 0)
																	{
																		bAddTempered = true;
																	}
																}
																else if (sItemValue1 == "Bottom Glass Only")
																{
																	if (i == 1)
																	{
																		bAddTempered = true;
																	}
																}
																else
																{
																	bAddTempered = true;
																}
										
																if (bAddTempered)
																{
																	BOMItem oBomItem = new BOMItem();
																	oBomItem.BOMName = sItemName1;
																	oBomItem.BOMValue = sItemValue1;
																	oWindowWorkOrder.BOM.Add(oBomItem);
																}
																break;
															}

														}														
														continue; // we need to evaluate this item differently than the rest of the options
													} // if tempered exists....so this is a special case see above for test branches

													if (i == 0)
													{
														// IndexOf(...) > 0 requires the word after the first
														// character. Glass Top (index 6) therefore goes onto
														// the top piece, while a name starting with Top,
														// such as Top Glass Type (index 0), fails this test
														// and reaches the shared branch below, which adds it
														// to both pieces.
														if (sName.IndexOf("Top") > 0 || sName == "Grille Division 1")
														{
															BOMItem oBomItem = new BOMItem();
															oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
															oBomItem.BOMValue = GetAttrValue(oItemValue,0);

															/// handle mbom items
															if (oMBomItems.ChildNodes.Count > 0)
															{
																foreach(XmlNode childNode in oMBomItems.ChildNodes)
																{
																	// get the mbomitem id
																	XmlNode idnode = childNode.SelectSingleNode("ID");
																	XmlNode valuenode = childNode.SelectSingleNode("Value");
										
																	MBOMItem oMBom = new MBOMItem();
																	oMBom.MBOMID = GetAttrValue(idnode,0);
																	oMBom.MBOMValue = double.Parse(GetAttrValue(valuenode,0));
																	oBomItem.MBOM.Add(oMBom);

																}
															}
															oWindowWorkOrder.BOM.Add(oBomItem);			
															// continue keeps this item from also reaching the
															// shared branch below during the same pass.
															continue;
														}
													}
													if (i == 1)
													{
														// Mirror of the top test: Glass Bottom (index 6)
														// goes onto the bottom piece, while a name beginning
														// with Bottom falls through to the shared branch.
														if (sName.IndexOf("Bottom") > 0 || sName == "Grille Division 2")
														{
															BOMItem oBomItem = new BOMItem();
															oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
															oBomItem.BOMValue = GetAttrValue(oItemValue,0);

															/// handle mbom items
															if (oMBomItems.ChildNodes.Count > 0)
															{
																foreach(XmlNode childNode in oMBomItems.ChildNodes)
																{
																	// get the mbomitem id
																	XmlNode idnode = childNode.SelectSingleNode("ID");
																	XmlNode valuenode = childNode.SelectSingleNode("Value");
										
																	MBOMItem oMBom = new MBOMItem();
																	oMBom.MBOMID = GetAttrValue(idnode,0);
																	oMBom.MBOMValue = double.Parse(GetAttrValue(valuenode,0));
																	oBomItem.MBOM.Add(oMBom);

																}
															}
															oWindowWorkOrder.BOM.Add(oBomItem);			
															continue;
														}
													}
										
													// Items that name neither Top nor Bottom after the
													// first character are shared and go onto both
													// pieces; for example, Glass Tint or Swiggle Fixed.
													if (sName.IndexOf("Bottom") <= 0 && sName.IndexOf("Top") <= 0)
													{
														BOMItem oBomItem = new BOMItem();
														oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
														oBomItem.BOMValue = GetAttrValue(oItemValue,0);

														/// handle mbom items
														if (oMBomItems.ChildNodes.Count > 0)
														{
															foreach(XmlNode childNode in oMBomItems.ChildNodes)
															{
															
																// get the mbomitem id
																XmlNode idnode = childNode.SelectSingleNode("ID");
																XmlNode valuenode = childNode.SelectSingleNode("Value");
										
																MBOMItem oMBom = new MBOMItem();
																oMBom.MBOMID = GetAttrValue(idnode,0);
																oMBom.MBOMValue = double.Parse(GetAttrValue(valuenode,0));
																oBomItem.MBOM.Add(oMBom);
															}
														}
														oWindowWorkOrder.BOM.Add(oBomItem);			
													}
												}
											}
	
								
											// grille options
											if (oGrillesBomItems != null)
											{
												foreach(XmlNode oGrillesNode in oGrillesBomItems.ChildNodes)
												{
													// we need to test each item for Division 1 for top and Division 2 for bottom.
													oBomGroupNode = oGrillesNode.SelectSingleNode("Name");
													XmlNode oItemValue = oGrillesNode.SelectSingleNode("Value");
													string sItemName = GetAttrValue(oBomGroupNode, 0); 
													// Grille items are divided by digit. A 1 after the
													// first character sends the item to the top piece,
													// otherwise a 2 sends it to the bottom piece, and a
													// name without either goes to both. For example,
													// Grille Division 2 goes to the bottom and Grille
													// Pattern to both. A name with both digits goes only
													// to the top, since the 1 test runs first.
													if (sItemName.IndexOf("1") > 0)
													{
														if (i == 0)
														{
															BOMItem oBomItem = new BOMItem();
															oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
															oBomItem.BOMValue = GetAttrValue(oItemValue,0);
															oWindowWorkOrder.BOM.Add(oBomItem);
														}
													}
													else if (sItemName.IndexOf("2") > 0)
													{
														if (i == 1)
														{
															BOMItem oBomItem = new BOMItem();
															oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
															oBomItem.BOMValue = GetAttrValue(oItemValue,0);
															oWindowWorkOrder.BOM.Add(oBomItem);
														}
													}
													else
													{
														BOMItem oBomItem = new BOMItem();
														oBomItem.BOMName = GetAttrValue(oBomGroupNode,0);
														oBomItem.BOMValue = GetAttrValue(oItemValue,0);
														oWindowWorkOrder.BOM.Add(oBomItem);

													}


												}
											}


											// Each built piece becomes its own entry, so a split
											// window with both pieces appears twice in the
											// returned list.
											oGlassReportOrders.Add(oWindowWorkOrder);
										} // if replacement item stuff
									} // for top/ bottom
								} // if high end options contains bottom or top glass indicator
							} // for windows in the window xml
						}	
					}
				}
     
			}
			// Entries keep the order of line items, then windows, then top before bottom.
			// SortOrders may reorder them afterwards.
			return oGlassReportOrders;
		}

		/// <summary>
		/// filter the collection of custom items reports to exlude non custom line items
		/// </summary>
		private void FilterNonCustomLineItems()
		{
			// Orders are collected first and removed afterwards, because removing inside the index
			// loop would shift later orders down and skip one. For example, removing index 1 of A,
			// B, C would move C to index 1 just as i becomes 2.
			WorkOrderList oRemoveItems = new WorkOrderList();
			
			//obtain a list of all work orders we want to NOT report on
			for (int i = 0; i < m_oWorkOrders.Count; i++)
			{
				WorkOrder oWO = m_oWorkOrders[i];
				// Every order that is not NorDERCUSTOM is queued for removal, so an empty list or
				// a list without custom items leaves the working list empty.
				if (oWO.ConfiguratorType != TormeVex.ConfiguratorTypes.NorDERCUSTOM)
				{
					oRemoveItems.Add(oWO);
				}
			}

			// now remove the listed work orders
			foreach (WorkOrder oWO in oRemoveItems)
			{
				m_oWorkOrders.Remove(oWO);
			}

		}


		/// <summary>
		/// filter out any items in the production run that do not meet the specified 
		/// IG criteria
		/// </summary>
		private void FilterWorkOrdersByIGFilter()
		{
			// exit if we haven't set a filter
			if (m_eFilter == ReportFilter.None)
				return;

			// loop and filter work orders
			WorkOrderList oRemovedOrders = new WorkOrderList();
			// Same collect-then-remove approach as the other filters, so the index loop sees a
			// stable list.
			for (int i =0; i < m_oWorkOrders.Count; i++)
			{
				WorkOrder oWO = m_oWorkOrders[i];

				string sSeries = "";
				string sUnit = "";
				string sGlassPosition = "";
				// Scans the BOM for Series, Unit and Glass Position and stops as soon as all three
				// hold non-empty text. A name repeated before that point overwrites the earlier
				// value.
				for (int j =0; j < oWO.BOM.Count; j ++)
				{
					BOMItem oBom = oWO.BOM[j];
					if (oBom.BOMName == "Series")
						sSeries = oBom.BOMValue;
					else if (oBom.BOMName == "Unit")
						sUnit = oBom.BOMValue;
					else if (oBom.BOMName == "Glass Position")
						sGlassPosition = oBom.BOMValue;
					if ((sSeries.Length > 0)&&(sUnit.Length > 0)&&(sGlassPosition.Length > 0))
					{
						break;
					}
				}

				// determine the IG type
				bool bTopIG = false;
				bool bBottomIG = false;
				bool bFixedIG = false;
				bool bNormalIG = false;

				// Only Series 40, written as Series 40 or 40, can be Top, Bottom or Fixed. Top and
				// Bottom need Operating in the unit name plus a Glass Position, which only split
				// pieces carry; Fixed needs Fixed anywhere in the unit name. For example, 40 with
				// Single Hung Operating and Bottom is Bottom, while Series 50 is always Normal.
				if (sSeries == "Series 40" || sSeries == "40")
				{
					if (sUnit.IndexOf("Operating") >= 0 && sGlassPosition == "Top")
						bTopIG = true;
				}
				if (sSeries == "Series 40" || sSeries == "40")
				{
					if (sUnit.IndexOf("Operating") >= 0 && sGlassPosition == "Bottom")
						bBottomIG = true;
				}

				if (sSeries == "Series 40" || sSeries == "40")
				{
					if (sUnit.IndexOf("Fixed") >= 0)
						bFixedIG = true;
				}

				// Normal means that none of the three flags is set. A unit name containing both
				// Operating and Fixed can set two flags at once, and such an order is then not
				// Normal.
				if (!bTopIG && !bBottomIG && !bFixedIG)
				{
					bNormalIG = true;
				}

				// Each case keeps the orders of its class and queues the rest for removal. A
				// ReportFilter value without a case here removes nothing.
				switch (m_eFilter)
				{
					case ReportFilter.Bottom:
					{
						if (bBottomIG)
							continue;

						oRemovedOrders.Add(oWO);

						continue;
					}
					case ReportFilter.Top:
					{
						if (bTopIG)
							continue;

						oRemovedOrders.Add(oWO);

						continue;
					}
					case ReportFilter.Fixed:
					{
						if (bFixedIG)
							continue;

						oRemovedOrders.Add(oWO);

						continue;
					}
					case ReportFilter.Normal:
					{
						if (bNormalIG)
							continue;

						oRemovedOrders.Add(oWO);
						
						continue;
					}
				}

			}

			// remove the unwanted items
			foreach (WorkOrder oWO in oRemovedOrders)
			{
				// Removal happens only after the scan, for the same index-shift reason as in
				// FilterNonCustomLineItems.
				m_oWorkOrders.Remove(oWO);
			}

		}

		/// <summary>
		/// Removes the work orders whose routings do not pass through the selected workcenter.
		/// </summary>
		private void FilterWorkOrdersByWorkcenter()
		{
			// we need to get a list of non-qualifying orders...
			WorkOrderList oRemovedOrders = new WorkOrderList();

			// Each order is checked against its routing steps, which may have to be loaded from
			// the call object first.
			for (int i =0; i < m_oWorkOrders.Count; i++)
			{
				WorkOrder oWO = m_oWorkOrders[i];
				
				// load the routings
				if (oWO.Assemblies == null || oWO.Assemblies.Count <= 0)
				{
					// Routings are loaded only when the order has none, using the configuration's
					// IgnoreModelError flag. If Assemblies is still null afterwards, the foreach
					// below throws NullReferenceException.
					m_oCC.LoadRoutings(ref oWO, m_oConfig.IgnoreModelError);
				}

				bool bFound = false;
				// An order qualifies when any step of any sub-assembly has exactly the filter
				// name. The break leaves only the inner loop, so the remaining sub-assemblies are
				// still scanned, which does not change the result.
				foreach ( SubAssembly oSub in oWO.Assemblies)
				{
					foreach (Workstation oWS in oSub.WorkCenterSteps)
					{
						if (oWS.Name == m_sWorkstationFilter)
						{
							bFound = true;
							break;
						}
					}
				}
				// Routings are unloaded for every order after the check, including orders whose
				// routings were already loaded before this method ran.
				if (!bFound)
					oRemovedOrders.Add(oWO);

				// unload the routing data
				m_oCC.UnloadRoutings(ref oWO);
			}
		
			// Removes the queued orders only after the loop has finished, so no index is skipped.
			foreach (WorkOrder oWO in oRemovedOrders)
				m_oWorkOrders.Remove(oWO);
		}

		/// <summary>
		/// Removes the work orders whose routings pass through none of the given workcenters.
		/// </summary>
		/// <param name="workcenters"></param>
		private void FilterWorkOrdersByWorkcenter(ArrayList workcenters)
		{
			// we need to get a list of non-qualifying orders...
			WorkOrderList oRemovedOrders = new WorkOrderList();

			// Same steps as the single-name overload, except that the match is against a list of
			// names.
			for (int i =0; i < m_oWorkOrders.Count; i++)
			{
				WorkOrder oWO = m_oWorkOrders[i];
				
				// load the routings
				if (oWO.Assemblies == null || oWO.Assemblies.Count <= 0)
				{
					m_oCC.LoadRoutings(ref oWO, m_oConfig.IgnoreModelError);
				}

				bool bFound = false;
				foreach ( SubAssembly oSub in oWO.Assemblies)
				{
					foreach (Workstation oWS in oSub.WorkCenterSteps)
					{
						// ArrayList.Contains compares with Equals, so for strings this is an
						// exact, case-sensitive match against any of the given names. An empty
						// list removes every order.
						if (workcenters.Contains(oWS.Name))
						{
							bFound = true;
							break;
						}
					}
				}
				if (!bFound)
					oRemovedOrders.Add(oWO);

				// unload the routing data
				m_oCC.UnloadRoutings(ref oWO);
			}
		
			// now iterate the removal list and remove each order from the run
			foreach (WorkOrder oWO in oRemovedOrders)
				m_oWorkOrders.Remove(oWO);
		}


		/// <summary>
		/// Helper function to create the custom items report
		/// </summary>
		/// <param name="Path"></param>
		private void GenerateCustomItemsXML(string Path)
		{
			// XmlTextWriter creates or overwrites the file at Path, and a null encoding makes it
			// write UTF-8. No XML declaration is written, because WriteStartDocument is never
			// called.
			XmlTextWriter xmltxtwriter = new XmlTextWriter(Path, null);
			try
			{
			xmltxtwriter.Formatting = Formatting.Indented;

			// create the document root node
			xmltxtwriter.WriteStartElement("CustomItemReport");

			xmltxtwriter.WriteStartElement("HeaderData");

			// write the report header
			xmltxtwriter.WriteStartElement("NumberOfItemsOnRun");
			// Counts the orders left after FilterNonCustomLineItems, not the whole run.
			xmltxtwriter.WriteString((m_oWorkOrders.Count).ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionEstTimeSpan");
			// Header values come from the run set through RunData, which must not be null here.
			xmltxtwriter.WriteString( m_oRun.TotalHours.ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunID");
			xmltxtwriter.WriteString( m_oRun.ID.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("EstStartDateTime");
			xmltxtwriter.WriteString( m_oRun.EstimatedStartDate.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunName");
			xmltxtwriter.WriteString( m_oRun.Name );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField1");
			xmltxtwriter.WriteString( m_oRun.HeadField1);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField2");
			xmltxtwriter.WriteString( m_oRun.HeadField2);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField3");
			xmltxtwriter.WriteString( m_oRun.HeadField3);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField4");
			xmltxtwriter.WriteString( m_oRun.HeadField4);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField5");
			xmltxtwriter.WriteString( m_oRun.HeadField5);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField6");
			xmltxtwriter.WriteString( m_oRun.HeadField6);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField7");
			xmltxtwriter.WriteString( m_oRun.HeadField7);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField8");
			xmltxtwriter.WriteString( m_oRun.HeadField8);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField9");
			xmltxtwriter.WriteString( m_oRun.HeadField9);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField10");
			xmltxtwriter.WriteString( m_oRun.HeadField10);
			xmltxtwriter.WriteEndElement();

			// Closes HeaderData, so the header is complete before any order is written.
			xmltxtwriter.WriteEndElement();
			xmltxtwriter.Flush();

			xmltxtwriter.WriteStartElement("WorkOrders");

		
			// With no orders, one placeholder WorkOrder marked No Data Available is written
			// instead, so the file always contains at least one WorkOrder element.
			if (m_oWorkOrders.Count > 0)
			{
				for(int i = 0; i < m_oWorkOrders.Count; i++)
				{
					WorkOrder oWO = (WorkOrder)m_oWorkOrders[i];
					// The BOM is loaded for each order just before writing and unloaded right
					// after, so only one order's BOM is held at a time.
					m_oCC.LoadBOM( ref oWO, m_oConfig.IgnoreModelError);

					xmltxtwriter.WriteStartElement("WorkOrder");

					
					xmltxtwriter.WriteStartElement("QuoteID");
					xmltxtwriter.WriteString( oWO.QuoteID.ToString()  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("QuoteNumber");
					xmltxtwriter.WriteString( oWO.QuoteNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_IntegrationID");
					xmltxtwriter.WriteString( oWO.WorkOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Quote_IntegrationID");
					xmltxtwriter.WriteString( oWO.SalesOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Picture");
					// Picture holds whatever string GetImageForWorkOrder returns for the line item
					// at the configured width and height.
					xmltxtwriter.WriteString( m_oDA.GetImageForWorkOrder(oWO.LineItemID.ToString(), m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight) );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Qty");
					xmltxtwriter.WriteString( oWO.Quantity.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LineNumber");
					xmltxtwriter.WriteString( oWO.LineNumber.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShipDate");
					xmltxtwriter.WriteString( oWO.ShipDate.ToShortDateString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShippingBranch");
					xmltxtwriter.WriteString( oWO.ShippingBranch );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Description");
					xmltxtwriter.WriteString( oWO.Description );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_ID");
					xmltxtwriter.WriteString( oWO.LineItemID.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("TrackID");
					xmltxtwriter.WriteString( oWO.TrackID );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ItemNumber");
					xmltxtwriter.WriteString( oWO.ItemNumber );
					xmltxtwriter.WriteEndElement();

					// BOM elements are numbered from 1 and hold Name: Value text; for example, the
					// first item Grille Type with value Colonial becomes BOM1 = Grille Type:
					// Colonial.
					for (int j = 1; j <= oWO.BOM.Count; j++)
					{
						BOMItem oItem = oWO.BOM[j-1];
						string sName = oItem.BOMName + ": " + oItem.BOMValue;
						xmltxtwriter.WriteStartElement("BOM" + j.ToString());
						xmltxtwriter.WriteString( sName );
						xmltxtwriter.WriteEndElement();
					}

					// Pads up to BOM30 with empty elements so every row has the same columns. For
					// example, 12 items fill BOM1 to BOM12, and BOM13 to BOM30 are empty. With
					// more than 30 items this loop runs zero times and every item is still
					// written, e.g. BOM1 to BOM32.
					for (int j = oWO.BOM.Count + 1; j <= 30; j++)
					{
						xmltxtwriter.WriteStartElement("BOM" + j.ToString());
						xmltxtwriter.WriteString( "" );
						xmltxtwriter.WriteEndElement();
					}

					xmltxtwriter.WriteEndElement();    // this ends the work order node

					// Unloaded after the order's element is closed, so the BOM list read above
					// stays intact while it is written.
					m_oCC.UnloadBOM(ref oWO);
					xmltxtwriter.Flush();
				}

			}
			else
			{
				xmltxtwriter.WriteStartElement("WorkOrder");
				xmltxtwriter.WriteStartElement("QuoteID");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("QuoteNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LI_IntegrationID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Quote_IntegrationID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Picture");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Qty");
				xmltxtwriter.WriteString( "No Data Available" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LineNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ShipDate");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ShippingBranch");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Description");
				xmltxtwriter.WriteString( "No Data Available"  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LI_ID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("TrackID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ItemNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				// The placeholder has the same 30 BOM columns as a padded data row.
				for (int j = 1; j <= 30 ; j++)
				{
					xmltxtwriter.WriteStartElement("BOM" + j.ToString());
					xmltxtwriter.WriteString( "" );
					xmltxtwriter.WriteEndElement();
				}
				xmltxtwriter.WriteEndElement();  // end the work order node
				xmltxtwriter.Flush();
			}
		
			xmltxtwriter.WriteEndElement(); // this ends the WorkOrders Node
			xmltxtwriter.WriteEndElement(); // this ends the root node of the document
			xmltxtwriter.Flush();
			}
			finally
			{
				// Close in finally releases the file even when a write or a LoadBOM call throws;
				// whatever was already flushed stays on disk as a partial document.
				xmltxtwriter.Close();
			}
	
		}

		
		/// <summary>
		/// Helper function to create the glass report
		/// </summary>
		/// <param name="Path"></param>
		private void GenerateGlassXML(string Path)
		{
			// Same file handling as the custom item report: the file is created or overwritten and
			// written as UTF-8 without a declaration.
			XmlTextWriter xmltxtwriter = new XmlTextWriter(Path, null);
			try
			{
			xmltxtwriter.Formatting = Formatting.Indented;

			// create the document root node
			xmltxtwriter.WriteStartElement("GlassReport");

			xmltxtwriter.WriteStartElement("HeaderData");

			// write the report header
			xmltxtwriter.WriteStartElement("NumberOfItemsOnRun");
			// Counts the flattened entries, so a split window with both pieces counts twice.
			xmltxtwriter.WriteString((m_oWorkOrders.Count).ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionEstTimeSpan");
			xmltxtwriter.WriteString( m_oRun.TotalHours.ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunID");
			xmltxtwriter.WriteString( m_oRun.ID.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("EstStartDateTime");
			xmltxtwriter.WriteString( m_oRun.EstimatedStartDate.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunName");
			xmltxtwriter.WriteString( m_oRun.Name );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField1");
			xmltxtwriter.WriteString( m_oRun.HeadField1);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField2");
			xmltxtwriter.WriteString( m_oRun.HeadField2);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField3");
			xmltxtwriter.WriteString( m_oRun.HeadField3);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField4");
			xmltxtwriter.WriteString( m_oRun.HeadField4);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField5");
			xmltxtwriter.WriteString( m_oRun.HeadField5);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField6");
			xmltxtwriter.WriteString( m_oRun.HeadField6);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField7");
			xmltxtwriter.WriteString( m_oRun.HeadField7);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField8");
			xmltxtwriter.WriteString( m_oRun.HeadField8);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField9");
			xmltxtwriter.WriteString( m_oRun.HeadField9);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField10");
			xmltxtwriter.WriteString( m_oRun.HeadField10);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteEndElement();
			xmltxtwriter.Flush();

			xmltxtwriter.WriteStartElement("GlassEntries");
		
			// With no entries, one placeholder GlassEntry is written, with No Data Available in
			// Qty and Description and every glass column empty.
			if (m_oWorkOrders.Count == 0)
			{
				xmltxtwriter.WriteStartElement("GlassEntry");
				xmltxtwriter.WriteStartElement("QuoteID");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("QuoteNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LI_IntegrationID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Quote_IntegrationID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Picture");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Qty");
				xmltxtwriter.WriteString( "No Data Available" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LineNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ShipDate");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ShippingBranch");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Description");
				xmltxtwriter.WriteString( "No Data Available"  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LI_ID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("TrackID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ItemNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				// new glass fields
				xmltxtwriter.WriteStartElement("Family");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Series");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Unit");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("UnitType");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Width");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Height");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("CallOutWidth");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("CallOutHeight");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassType");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Tempered");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassTint");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassPosition");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassWidth");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassHeight");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassArea");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassOverallThickness");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassThickness");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Glass");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Swiggle");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				// grilles
				xmltxtwriter.WriteStartElement("GrilleType");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GrilleTypeColor");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GrillePattern");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GrilleDivision");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				
				// set up the glass entry fields

				xmltxtwriter.WriteStartElement("GlassEntryField1");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField2");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField3");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField4");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField5");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField6");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField7");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField8");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField9");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("GlassEntryField10");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteEndElement();  // end the glass entry node
				xmltxtwriter.Flush();
			}
			else
			{

				for(int i = 0; i < m_oWorkOrders.Count; i++)
				{
					// Each entry is written from its own BOM list, built by SetupGlassReport, as
					// the existing assumption below states.
					WorkOrder oWO = (WorkOrder)m_oWorkOrders[i];

					xmltxtwriter.WriteStartElement("GlassEntry");

					
					xmltxtwriter.WriteStartElement("QuoteID");
					xmltxtwriter.WriteString( oWO.QuoteID.ToString()  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("QuoteNumber");
					xmltxtwriter.WriteString( oWO.QuoteNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_IntegrationID");
					xmltxtwriter.WriteString( oWO.WorkOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Quote_IntegrationID");
					xmltxtwriter.WriteString( oWO.SalesOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Picture");
					xmltxtwriter.WriteString( m_oDA.GetImageForWorkOrder(oWO.LineItemID.ToString(), m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight) );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Qty");
					xmltxtwriter.WriteString( oWO.Quantity.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LineNumber");
					xmltxtwriter.WriteString( oWO.LineNumber.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShipDate");
					xmltxtwriter.WriteString( oWO.ShipDate.ToShortDateString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShippingBranch");
					xmltxtwriter.WriteString( oWO.ShippingBranch );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Description");
					xmltxtwriter.WriteString( oWO.Description );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_ID");
					xmltxtwriter.WriteString( oWO.LineItemID.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("TrackID");
					xmltxtwriter.WriteString( oWO.TrackID );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ItemNumber");
					xmltxtwriter.WriteString( oWO.ItemNumber );
					xmltxtwriter.WriteEndElement();

					// setup the new glass fields  - ASSUMPTION IS THAT BOM IS LOADED!!!
					string sFamily = "";
					string sSeries = "";
					string sUnit = "";
					string sUnitType = "";
					string sWidth = "";
					string sHeight = "";
					string sCallOutWidth = "";
					string sCallOutHeight = "";
					string sGlassType = "";
					string sGlassTint = "";
					string sTempered = "";
					string sGlassPosition = "";
					string sGlassWidth = "";
					string sGlassHeight = "";
					string sGlassArea = "";
					string sGlassOverallThickness = "";
					string sGlassThickness = "";
					string sGlass = "";
					string sSwiggle = "";
					string sGrilleType = "";
					string sGrilleTypeColor = "";
					string sGrillePattern = "";
					string sGrilleDivision = "";
					string sGrilleVDivision = "";
					string sGrilleHDivision = "";

					// Each BOM item is routed to one column by exact name. For names that share a
					// column, such as Glass Width and Glass Top Width, the item appearing later in
					// the BOM overwrites the earlier one; for example, Glass Width 30 followed by
					// Glass Top Width 29.5 reports 29.5.
					foreach (BOMItem oItem in oWO.BOM)
					{
						switch (oItem.BOMName)
						{
							case "Family":
								sFamily = oItem.BOMValue; break;
							case "Series":
								sSeries = oItem.BOMValue; break;
							case "Unit":
								sUnit = oItem.BOMValue; break;
							case "Unit Type":
								sUnitType = oItem.BOMValue; break;
							case "Width":
								// continue inside the switch skips to the next BOM item, so an
								// empty Width, Frame Width, Height, Frame Height or glass type
								// value never erases one already found.
								if (oItem.BOMValue.Length <= 0) continue;
								sWidth = oItem.BOMValue; break;
							case "Frame Width":
								if (oItem.BOMValue.Length <= 0) continue;
								sWidth = oItem.BOMValue; break;
							case "Height":
								if (oItem.BOMValue.Length <= 0) continue;
								sHeight = oItem.BOMValue; break;
							case "Frame Height":
								if (oItem.BOMValue.Length <= 0) continue;
								sHeight = oItem.BOMValue; break;
							case "Call-Out Width":
								sCallOutWidth = oItem.BOMValue; break;
							case "Call-Out Height":
								sCallOutHeight = oItem.BOMValue; break;
							case "Glass Type":
								if (oItem.BOMValue.Length <= 0) continue;
								sGlassType = oItem.BOMValue; break;
							case "Top Glass Type":
								if (oItem.BOMValue.Length <= 0) continue;
								sGlassType = oItem.BOMValue; break;
							case "Bottom Glass Type":
								if (oItem.BOMValue.Length <= 0) continue;
								sGlassType = oItem.BOMValue; break;
							case "Glass Tint":
								sGlassTint = oItem.BOMValue; break;
							case "Tempered":
								sTempered = oItem.BOMValue; break;
							case "Glass Position":
								sGlassPosition = oItem.BOMValue; break;
							case "Glass Width":
								sGlassWidth = oItem.BOMValue; break;
							case "Glass Top Width":
								sGlassWidth = oItem.BOMValue; break;
							case "Glass Bottom Width":
								sGlassWidth = oItem.BOMValue; break;
							case "Glass Fixed Width":
								sGlassWidth = oItem.BOMValue; break;
							case "Glass Height":
								sGlassHeight = oItem.BOMValue; break;
							case "Glass Top Height":
								sGlassHeight = oItem.BOMValue; break;
							case "Glass Bottom Height":
								sGlassHeight = oItem.BOMValue; break;
							case "Glass Fixed Height":
								sGlassHeight = oItem.BOMValue; break;
							case "Glass Area":
								sGlassArea = oItem.BOMValue; break;
							case "Glass Top Area":
								sGlassArea = oItem.BOMValue; break;
							case "Glass Bottom Area":
								sGlassArea = oItem.BOMValue; break;
							case "Glass Thickness":
								sGlassThickness = oItem.BOMValue; break;
							case "Glass Top Thickness":
								sGlassThickness = oItem.BOMValue; break;
							case "Glass Bottom Thickness":
								sGlassThickness = oItem.BOMValue; break;
							case "Glass Overall Thickness":
								sGlassOverallThickness = oItem.BOMValue; break;
							case "Glass Top Overall Thickness":
								sGlassOverallThickness = oItem.BOMValue; break;
							case "Glass Bottom Overall Thickness":
								sGlassOverallThickness = oItem.BOMValue; break;
							case "Glass":
								// Glass takes the MBOM ID of the first MBOM entry, not the item's
								// value. An item without MBOM entries is skipped, so an earlier
								// glass ID stays.
								if (oItem.MBOM.Count <= 0) continue;
								MBOMItem oGlass = (MBOMItem)oItem.MBOM[0];
								sGlass = oGlass.MBOMID; break;
							case "Glass Top":
								if (oItem.MBOM.Count <= 0) continue;
								MBOMItem oGlass1 = (MBOMItem)oItem.MBOM[0];
								sGlass = oGlass1.MBOMID; break;
							case "Glass Bottom":
								if (oItem.MBOM.Count <= 0) continue;
								MBOMItem oGlass2 = (MBOMItem)oItem.MBOM[0];
								sGlass = oGlass2.MBOMID; break;
							case "Swiggle":
								sSwiggle = oItem.BOMValue; break;
							case "Swiggle Top":
								sSwiggle = oItem.BOMValue; break;
							case "Swiggle Bottom":
								sSwiggle = oItem.BOMValue; break;
							case "Swiggle Fixed":
								sSwiggle = oItem.BOMValue; break;
							case "Grille Type":
								sGrilleType = oItem.BOMValue; break;
							case "Grille Pattern":
								sGrillePattern = oItem.BOMValue; break;
							case "Grille Type Color":
								sGrilleTypeColor = oItem.BOMValue; break;
							case "Grille Division 1":
								sGrilleDivision = oItem.BOMValue; break;
							case "Grille Division 2":
								sGrilleDivision = oItem.BOMValue; break;
							case "Grille Vertical Division 1":
								sGrilleVDivision = oItem.BOMValue; break;
							case "Grille Vertical Division 2":
								sGrilleVDivision = oItem.BOMValue; break;
							case "Grille Horizontal Division 1":
								sGrilleHDivision = oItem.BOMValue; break;
							case "Grille Horizontal Division 2":
								sGrilleHDivision = oItem.BOMValue; break;
						}
					}
				

					xmltxtwriter.WriteStartElement("Family");
					xmltxtwriter.WriteString( sFamily );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Series");
					xmltxtwriter.WriteString( sSeries );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Unit");
					xmltxtwriter.WriteString( sUnit );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("UnitType");
					xmltxtwriter.WriteString( sUnitType );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Width");
					xmltxtwriter.WriteString( sWidth );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Height");
					xmltxtwriter.WriteString( sHeight );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("CallOutWidth");
					xmltxtwriter.WriteString( sCallOutWidth );
					xmltxtwriter.WriteEndElement();


					xmltxtwriter.WriteStartElement("CallOutHeight");
					xmltxtwriter.WriteString( sCallOutHeight );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassType");
					xmltxtwriter.WriteString( sGlassType );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Tempered");
					xmltxtwriter.WriteString( sTempered );
					xmltxtwriter.WriteEndElement();

					
					xmltxtwriter.WriteStartElement("GlassTint");
					xmltxtwriter.WriteString( sGlassTint );
					xmltxtwriter.WriteEndElement();

		
					xmltxtwriter.WriteStartElement("GlassPosition");
					xmltxtwriter.WriteString( sGlassPosition );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassWidth");
					
					// Width, height, thickness and swiggle are parsed as float and passed to
					// ConvertDecimalToFraction with a step of 1/64 and the Round direction. An
					// empty or non-numeric value makes float.Parse throw, and the catch writes an
					// empty element instead.
					string sTempWidth = "";
					try
					{
						// float.Parse uses the current culture, so a value such as 23.5 parses
						// only where the decimal separator is a period; elsewhere the column comes
						// out empty.
						float dTempWidth = float.Parse(sGlassWidth);
						sTempWidth = GeneralMath.ConvertDecimalToFraction( dTempWidth, 1.0F / 64.0F, GeneralMath.RoundDirection.Round);
					}
					catch
					{
						sTempWidth = "";
					}
					xmltxtwriter.WriteString( sTempWidth );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassHeight");
					
					string sTempHeight = "";
					try
					{
						float dTempHeight = float.Parse(sGlassHeight);
						sTempHeight = GeneralMath.ConvertDecimalToFraction( dTempHeight, 1.0F / 64.0F, GeneralMath.RoundDirection.Round);
					}
					catch
					{
						sTempHeight = "";
					}
					xmltxtwriter.WriteString( sTempHeight );
					xmltxtwriter.WriteEndElement();
				
					// Glass area and overall thickness are written exactly as found, without the
					// fraction conversion.
					xmltxtwriter.WriteStartElement("GlassArea");
					xmltxtwriter.WriteString( sGlassArea );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassOverallThickness");
					xmltxtwriter.WriteString( sGlassOverallThickness );
					xmltxtwriter.WriteEndElement();
					xmltxtwriter.WriteStartElement("GlassThickness");
					
					string sTempThickness = "";
					try
					{
						float dTempThickness = float.Parse(sGlassThickness);
						sTempThickness = GeneralMath.ConvertDecimalToFraction( dTempThickness, 1.0F / 64.0F, GeneralMath.RoundDirection.Round);
					}
					catch
					{
						sTempThickness = "";
					}
					xmltxtwriter.WriteString( sTempThickness );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Glass");
					xmltxtwriter.WriteString( sGlass );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Swiggle");
					
					string sTempSwiggle = "";
					try
					{
						float dTempSwiggle = float.Parse(sSwiggle);
						sTempSwiggle = GeneralMath.ConvertDecimalToFraction( dTempSwiggle, 1.0F / 64.0F, GeneralMath.RoundDirection.Round);
					}
					catch
					{
						sTempSwiggle = "";
					}
					xmltxtwriter.WriteString( sTempSwiggle );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GrilleType");
					xmltxtwriter.WriteString( sGrilleType );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GrilleTypeColor");
					xmltxtwriter.WriteString( sGrilleTypeColor );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GrillePattern");
					xmltxtwriter.WriteString( sGrillePattern );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GrilleDivision");
					xmltxtwriter.WriteString( sGrilleDivision );
					xmltxtwriter.WriteEndElement();

					// The horizontal and vertical grille divisions exist only on data rows; the
					// placeholder row written for an empty list has no such elements.
					xmltxtwriter.WriteStartElement("GrilleHorizontalDivision");
					xmltxtwriter.WriteString( sGrilleHDivision );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GrilleVerticalDivision");
					xmltxtwriter.WriteString( sGrilleVDivision );
					xmltxtwriter.WriteEndElement();

					string sPurchaseItemString = "";
					if (oWO.PurchaseItems.Count > 0)
					{
						foreach(PurchaseItem oPurchaseItem in oWO.PurchaseItems)
						{
							// Purchase items are joined as Name - PONumber followed by a comma and
							// a space; for example, two items give A - P1, B - P2, .
							sPurchaseItemString += oPurchaseItem.Name + " - " + oPurchaseItem.PONumber + ", ";
						}
						// Dropping the last two characters removes the trailing comma and space,
						// leaving A - P1, B - P2. It runs only when at least one item was added,
						// so Substring never gets a negative length.
						sPurchaseItemString = sPurchaseItemString.Substring(0, sPurchaseItemString.Length-2);
					}

					xmltxtwriter.WriteStartElement("GlassEntryField1");
					xmltxtwriter.WriteString( sPurchaseItemString );
					xmltxtwriter.WriteEndElement();

					// set up the remaining glass entry fields
					xmltxtwriter.WriteStartElement("GlassEntryField2");
					// The remaining entry fields are always empty but keep the column set fixed.
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField3");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField4");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField5");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField6");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField7");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField8");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField9");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("GlassEntryField10");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteEndElement();	// end the glass Entry node
					xmltxtwriter.Flush();
				}
			}
		
			xmltxtwriter.WriteEndElement(); // this ends the GlassEntries Node
			xmltxtwriter.WriteEndElement(); // this ends the root node of the document
			xmltxtwriter.Flush();
			}
			finally
			{
				// Releases the file in every case, as in the custom item writer.
				xmltxtwriter.Close();
			}
		}

		
		/// <summary>
		/// Glass report for several production runs; does nothing yet.
		/// </summary>
		/// <param name="Path"></param>
		/// <param name="TablesAsProductionRuns"></param>
		public void GenerateGlassReportXML(string Path, ArrayList TablesAsProductionRuns)
		{
		}

		/// <summary>
		/// Custom item report for several production runs; does nothing yet.
		/// </summary>
		/// <param name="Path"></param>
		/// <param name="TablesAsProductionRuns"></param>
		public void GenerateCustomItemsReportXML(string Path, ArrayList TablesAsProductionRuns)
		{
		}


		/// <summary>
		///  Writes the MBS report for a list of production runs rather than one production run at a time.
		/// </summary>
		/// <param name="Path"></param><param name="TablesAsProductionRuns"></param>
		/// <remarks>
		/// * the header data is taken from the first run in the list
		/// * all runs are looped and the WO's are written
		/// * WO's are enriched by loading BOM Data while they are written
		/// </remarks>
		public void GenerateMBSReportXML(string Path, ArrayList TablesAsProductionRuns)
		{
		
			// z only indexes the run loop below.
			int z = 0;
			ProductionRun oRun = null;
		
			// Header values come from the first run in the list. An empty list falls back to a new
			// ProductionRun, whose field values are whatever its constructor sets.
			if (TablesAsProductionRuns.Count > 0)
			{
				oRun = (ProductionRun) TablesAsProductionRuns[0];
			}
			else 
			{
				oRun = new ProductionRun();
			}

			// Same file handling as the other writers: created or overwritten at Path and written
			// as UTF-8.
			XmlTextWriter xmltxtwriter = new XmlTextWriter(Path, null);
			try
			{
			xmltxtwriter.Formatting = Formatting.Indented;
 
			// create the document root node
			xmltxtwriter.WriteStartElement("MBSReport");

			xmltxtwriter.WriteStartElement("HeaderData");

			// write the report header			
			xmltxtwriter.WriteStartElement("NumberOfItemsOnRun");
			// The item count is written empty; this variant does not count orders across the runs.
			xmltxtwriter.WriteString("");
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionEstTimeSpan");
			xmltxtwriter.WriteString(oRun.TotalHours.ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunID");
			xmltxtwriter.WriteString( oRun.ID.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("EstStartDateTime");
			xmltxtwriter.WriteString( oRun.EstimatedStartDate.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunName");
			xmltxtwriter.WriteString(oRun.Name.ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField1");
			xmltxtwriter.WriteString(oRun.HeadField1);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField2");
			xmltxtwriter.WriteString( oRun.HeadField2);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField3");
			xmltxtwriter.WriteString( oRun.HeadField3);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField4");
			xmltxtwriter.WriteString( oRun.HeadField4);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField5");
			xmltxtwriter.WriteString( oRun.HeadField5);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField6");
			xmltxtwriter.WriteString( oRun.HeadField6);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField7");
			xmltxtwriter.WriteString( oRun.HeadField7);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField8");
			xmltxtwriter.WriteString( oRun.HeadField8);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField9");
			xmltxtwriter.WriteString( oRun.HeadField9);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField10");
			xmltxtwriter.WriteString( oRun.HeadField10);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteEndElement();
			xmltxtwriter.Flush();

			xmltxtwriter.WriteStartElement("WorkOrders");

			ProductionRun run;
			// This variant reads each run's own Orders and bypasses m_oWorkOrders, the filters and
			// the sort. With no orders it writes an empty WorkOrders element and no placeholder
			// row.
			for (z =0; z < TablesAsProductionRuns.Count; z++)
			{

				// Each list element must be a ProductionRun, or this cast throws
				// InvalidCastException.
				run = (ProductionRun) TablesAsProductionRuns[z];
				
				for(int i = 0; i < run.Orders.Count; i++)
				{
					WorkOrder oWO = (WorkOrder)run.Orders[i];
					// The BOM is loaded per order and unloaded after the order's element is
					// flushed, as in the single-run writers.
					m_oCC.LoadBOM( ref oWO, m_oConfig.IgnoreModelError);

					xmltxtwriter.WriteStartElement("WorkOrder");

					xmltxtwriter.WriteStartElement("QuoteID");
					xmltxtwriter.WriteString( oWO.QuoteID.ToString()  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("QuoteNumber");
					xmltxtwriter.WriteString( oWO.QuoteNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_IntegrationID");
					xmltxtwriter.WriteString( oWO.WorkOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Quote_IntegrationID");
					xmltxtwriter.WriteString( oWO.SalesOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Picture");
					xmltxtwriter.WriteString( m_oDA.GetImageForWorkOrder(oWO.LineItemID.ToString(), m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight) );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Qty");
					xmltxtwriter.WriteString( oWO.Quantity.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LineNumber");
					xmltxtwriter.WriteString( oWO.LineNumber.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShipDate");
					xmltxtwriter.WriteString( oWO.ShipDate.ToShortDateString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShippingBranch");
					xmltxtwriter.WriteString( oWO.ShippingBranch );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Description");
					xmltxtwriter.WriteString( oWO.Description );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_ID");
					xmltxtwriter.WriteString( oWO.LineItemID.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("TrackID");
					xmltxtwriter.WriteString( oWO.TrackID );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ItemNumber");
					xmltxtwriter.WriteString( oWO.ItemNumber );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField1");
					xmltxtwriter.WriteString( oWO.WindowCount.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField2");
					// WorkOrderField2 and WorkOrderField4 take the name and first header field of
					// the run this order belongs to, so the rows of several runs can be told apart
					// in one file.
					xmltxtwriter.WriteString( run.Name);
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField3");
					// WorkOrderField3 is the window count times the quantity, computed by
					// CalculateTotalWindowCount.
					xmltxtwriter.WriteString( CalculateTotalWindowCount(oWO) );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField4");
					xmltxtwriter.WriteString( run.HeadField1 );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField5");
					xmltxtwriter.WriteString( "" );
					xmltxtwriter.WriteEndElement();
			
					xmltxtwriter.WriteStartElement("WorkOrderField6");
					xmltxtwriter.WriteString(  ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField7");
					xmltxtwriter.WriteString(  "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField8");
					xmltxtwriter.WriteString(  "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField9");
					xmltxtwriter.WriteString(  "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField10");
					xmltxtwriter.WriteString(  "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteEndElement();	// this ends the work order node

					xmltxtwriter.Flush();
					m_oCC.UnloadBOM(ref oWO);
				}
			}
		
			xmltxtwriter.WriteEndElement(); // this ends the WorkOrders Node
			xmltxtwriter.WriteEndElement(); // this ends the root node of the document
			xmltxtwriter.Flush();
			}
			finally
			{
				xmltxtwriter.Close();
			}
	
		}

		/// <summary>
		/// Helper method to efficiently export the MBS Report, which only need file name and the bare minimum of 
		/// data.
		/// </summary>
		/// <param name="Path">File name will include the path</param>
		private void GenerateGenericXML(string Path)
		{
			// Writes the same element layout as the multi-run MBS report, but from m_oWorkOrders
			// as GenerateMBSReportXML left it after filtering and sorting; m_oRun supplies the
			// header.
			XmlTextWriter xmltxtwriter = new XmlTextWriter(Path, null);
			try
			{
			xmltxtwriter.Formatting = Formatting.Indented;

			// create the document root node
			xmltxtwriter.WriteStartElement("MBSReport");

			xmltxtwriter.WriteStartElement("HeaderData");

			// write the report header
			xmltxtwriter.WriteStartElement("NumberOfItemsOnRun");
			// The count reflects the filtered list, not the run's full order count.
			xmltxtwriter.WriteString( ( m_oWorkOrders.Count).ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionEstTimeSpan");
			xmltxtwriter.WriteString(m_oRun.TotalHours.ToString());
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunID");
			xmltxtwriter.WriteString( m_oRun.ID.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("EstStartDateTime");
			xmltxtwriter.WriteString( m_oRun.EstimatedStartDate.ToString() );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("ProductionRunName");
			xmltxtwriter.WriteString( m_oRun.Name );
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField1");
			xmltxtwriter.WriteString( m_oRun.HeadField1);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField2");
			xmltxtwriter.WriteString( m_oRun.HeadField2);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField3");
			xmltxtwriter.WriteString( m_oRun.HeadField3);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField4");
			xmltxtwriter.WriteString( m_oRun.HeadField4);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField5");
			xmltxtwriter.WriteString( m_oRun.HeadField5);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField6");
			xmltxtwriter.WriteString( m_oRun.HeadField6);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField7");
			xmltxtwriter.WriteString( m_oRun.HeadField7);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField8");
			xmltxtwriter.WriteString( m_oRun.HeadField8);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField9");
			xmltxtwriter.WriteString( m_oRun.HeadField9);
			xmltxtwriter.WriteEndElement();

			xmltxtwriter.WriteStartElement("HeaderOrderField10");
			xmltxtwriter.WriteString( m_oRun.HeadField10);
			xmltxtwriter.WriteEndElement();
			
			xmltxtwriter.WriteEndElement();
			xmltxtwriter.Flush();

			xmltxtwriter.WriteStartElement("WorkOrders");
		
			// With no orders, one placeholder WorkOrder marked No Data Available is written, with
			// all ten work order fields empty.
			if (m_oWorkOrders.Count == 0)
			{
				xmltxtwriter.WriteStartElement("WorkOrder");
				xmltxtwriter.WriteStartElement("QuoteID");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("QuoteNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LI_IntegrationID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Quote_IntegrationID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Picture");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Qty");
				xmltxtwriter.WriteString( "No Data Available" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LineNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ShipDate");
				xmltxtwriter.WriteString( "" );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ShippingBranch");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("Description");
				xmltxtwriter.WriteString( "No Data Available"  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("LI_ID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("TrackID");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("ItemNumber");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				// set up the work order fields
				xmltxtwriter.WriteStartElement("WorkOrderField1");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField2");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField3");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField4");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField5");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField6");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField7");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField8");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField9");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteStartElement("WorkOrderField10");
				xmltxtwriter.WriteString( ""  );
				xmltxtwriter.WriteEndElement();

				xmltxtwriter.WriteEndElement();  // end the work order node
				xmltxtwriter.Flush();
			}
			else
			{
				for(int i = 0; i < m_oWorkOrders.Count; i++)
				{
					
					WorkOrder oWO = (WorkOrder)m_oWorkOrders[i];
					// LoadBOM runs for each order before it is written, and UnloadBOM runs after
					// the element closes, keeping one BOM in memory at a time.
					m_oCC.LoadBOM( ref oWO, m_oConfig.IgnoreModelError);
					xmltxtwriter.WriteStartElement("WorkOrder");

					xmltxtwriter.WriteStartElement("QuoteID");
					xmltxtwriter.WriteString( oWO.QuoteID.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("QuoteNumber");
					xmltxtwriter.WriteString( oWO.QuoteNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_IntegrationID");
					xmltxtwriter.WriteString( oWO.WorkOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Quote_IntegrationID");
					xmltxtwriter.WriteString( oWO.SalesOrderNumber  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Picture");
					xmltxtwriter.WriteString( m_oDA.GetImageForWorkOrder(oWO.LineItemID.ToString(), m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight) );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Qty");
					xmltxtwriter.WriteString( oWO.Quantity.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LineNumber");
					xmltxtwriter.WriteString( oWO.LineNumber.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShipDate");
					xmltxtwriter.WriteString( oWO.ShipDate.ToShortDateString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ShippingBranch");
					xmltxtwriter.WriteString( oWO.ShippingBranch );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("Description");
					xmltxtwriter.WriteString( oWO.Description );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("LI_ID");
					xmltxtwriter.WriteString( oWO.LineItemID.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("TrackID");
					xmltxtwriter.WriteString( oWO.TrackID );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("ItemNumber");
					xmltxtwriter.WriteString( oWO.ItemNumber );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField1");
					xmltxtwriter.WriteString( oWO.WindowCount.ToString() );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField2");
					// WorkOrderField2 is the current run's name for every order. WorkOrderField4
					// stays empty here, unlike the multi-run variant, which writes the run's first
					// header field.
					xmltxtwriter.WriteString( this.m_oRun.Name);
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField3");
					// Same total as in the multi-run variant: the window count times the quantity.
					xmltxtwriter.WriteString( CalculateTotalWindowCount(oWO) );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField4");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField5");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField6");
					xmltxtwriter.WriteString( ""  );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField7");
					xmltxtwriter.WriteString( "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField8");
					xmltxtwriter.WriteString( "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField9");
					xmltxtwriter.WriteString( "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteStartElement("WorkOrderField10");
					xmltxtwriter.WriteString( "" );
					xmltxtwriter.WriteEndElement();

					xmltxtwriter.WriteEndElement();	// end the work order node

					m_oCC.UnloadBOM(ref oWO);
					xmltxtwriter.Flush();
				}
			}
		
			xmltxtwriter.WriteEndElement(); // this ends the WorkOrders Node
			xmltxtwriter.WriteEndElement(); // this ends the root node of the document
			xmltxtwriter.Flush();
			}
			finally
			{
				xmltxtwriter.Close();
			}
	
		}

		private string CalculateTotalWindowCount(WorkOrder oWO)
		{
			// Multiplies the windows per unit by the ordered quantity and returns it as text; for
			// example, WindowCount 3 and Quantity 4 give 12.
			return (oWO.WindowCount * oWO.Quantity).ToString();
		}

		/// <summary>
		/// Returns the value of the attribute at the given index of the node.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="Count"></param>
		/// <returns></returns>
		private string GetAttrValue(XmlNode node, int Count) 
		{
			// Reads by position, not by attribute name, so callers depend on attribute order in
			// the BOM XML. A null node, a node without attributes, or an index past the last
			// attribute ends in NullReferenceException, since Item returns null when the index is
			// out of range.
			XmlNamedNodeMap nodeMap = node.Attributes;
			return nodeMap.Item( Count ).Value;
		}


		#region Private Members
		/// <summary>
		/// Call object used to fetch BOM XML from the configurator and to load and unload routings
		/// and BOMs on work orders.
		/// </summary>
		private CallParadigm m_oCC;
		/// <summary>
		/// Data access used as the store for BOM XML by line item ID and as the source of work
		/// order images.
		/// </summary>
		private BaseDataAccess m_oDA;
		/// <summary>
		/// Run whose header fields the single-run writers print; set through RunData.
		/// </summary>
		private ProductionRun m_oRun;
		/// <summary>
		/// Working list shared by the filters, SortOrders, SetupGlassReport and the single-run
		/// writers. Filters remove from it in place, and SortOrders and the glass report replace
		/// it.
		/// </summary>
		private WorkOrderList m_oWorkOrders;
		/// <summary>
		/// SortBy values applied in order by SortOrders; empty after Initialize and null after
		/// ReleaseTempResources.
		/// </summary>
		private ArrayList m_oSortOrder;
		/// <summary>
		/// Workstation name for the workcenter filter; null or empty means no filtering.
		/// </summary>
		private string m_sWorkstationFilter;
		/// <summary>
		/// IG class to keep; None disables FilterWorkOrdersByIGFilter.
		/// </summary>
		private ReportFilter m_eFilter;
		/// <summary>
		/// Supplies the IgnoreModelError flag passed to LoadRoutings and LoadBOM, and the image
		/// width and height passed to GetImageForWorkOrder.
		/// </summary>
		private SchedulerConfiguration m_oConfig;
		#endregion

		
	}
}
