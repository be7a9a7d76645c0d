/*
 * Builds an XML data source for a scheduler report from a list of work orders and saves it to a
 * path. GenerateDataSource picks one of three layouts from the definition's record pattern: one
 * WorkOrder element per work order, one Assembly element per matching bill-of-materials node, or
 * one Part element per matching part. For the assembly and part layouts, each work order is first
 * expanded by walking its multilevel BOM tree depth-first and cloning the work order for every
 * node that matches the definition. All three layouts use WriteWorkOrderData for the common work
 * order fields. The finished XML string is passed to ReportingHelper to be saved.
 */
using System;
using System.IO;
using System.Xml;
using ZALDETIA.View;
using TormeVex.Scheduling;
using TormeVex;



namespace ZALDETIA.SchedulerNET
{
	public class DataSourceCreator
	{
		/// <summary>
		/// Destination file path, passed to the save helpers at the end of GenerateDataSource.
		/// </summary>
		private string m_sPath;
		/// <summary>
		/// Never null after construction, because the constructor replaces a missing definition.
		/// </summary>
		private DataDefinition m_oDefinition;
		private WorkOrderList m_oWorkOrders;
		private BaseDataAccess m_oDA;
		private SchedulerConfiguration m_oConfig;
		private SchedulerActiveReport m_oReport;
        private ZALDETIA.User.clsUser m_oUser;
		private const string WORKORDER_DATASOURCE_NAME = "CalnoVioData";
		private const string ASSEMBLY_DATASOURCE_NAME = "CalnoVioData";

		public DataSourceCreator(string Path, DataDefinition Definition, WorkOrderList WorkOrders, BaseDataAccess oDA, SchedulerConfiguration oConfig, SchedulerActiveReport oReport, ZALDETIA.User.clsUser user)
		{
			this.m_sPath = Path;
			this.m_oDefinition = Definition;
			this.m_oWorkOrders = WorkOrders;
			this.m_oDA = oDA;
			this.m_oConfig = oConfig;
			this.m_oReport = oReport;
            this.m_oUser = user;
			// A null definition becomes an empty one with RecordPattern None, so
			// GenerateDataSource always has a definition to read and uses the plain work order
			// layout.
			if (m_oDefinition == null)
			{
				m_oDefinition = new DataDefinition();
				m_oDefinition.RecordPattern = DataDefinitionRecordPattern.None;
			}
		}

		public void GenerateDataSource()
		{
			using(ViewPerformanceTimer surpressWarning = new ViewPerformanceTimer("GenerateDataSource", "Finished generating report xml data source"))
			{
			// The XML is built in memory in a StringWriter and only reaches a file through the
			// ReportingHelper calls below.
			using (StringWriter sw = new StringWriter())
			using (XmlTextWriter writer = new XmlTextWriter(sw))
			{
			writer.Formatting = Formatting.Indented;
			// The record pattern selects the layout. For Assemblies and Parts, the work order list
			// is first expanded into one clone per matching BOM node or part, and the clones are
			// written instead of the originals.
			if (m_oDefinition.RecordPattern == DataDefinitionRecordPattern.None)
			{
				GenerateWorkOrderDataSource(writer);
			}
			else if (m_oDefinition.RecordPattern == DataDefinitionRecordPattern.Assemblies)
			{
				WorkOrderList assemblyWorkOrders = BreakWorkOrdersIntoAssemblies();
				GenerateAssemblyDataSource(assemblyWorkOrders, writer);
			}
			else if (m_oDefinition.RecordPattern == DataDefinitionRecordPattern.Parts)
			{
				WorkOrderList partWorkOrders = BreakWorkOrdersIntoParts();
				GeneratePartDataSource(partWorkOrders, writer);
			}

			string dataSource = sw.ToString();

			writer.Flush();
			writer.Close();
			// When the report only produces a data source and a data source folder is configured,
			// data source information is added to the string and it is saved under the report's
			// name. Otherwise the plain XML is written to m_sPath.
			if (m_oReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_oConfig.ReportDataSourcePath))
			{
                ReportingHelper.AddDataSourceInfo(ref dataSource, m_oReport, this.m_oUser, m_oDA);
                ReportingHelper.SaveReportDataSourceToFileSystem(dataSource, m_oReport.Name, m_sPath);
			}
			else
			{
				ReportingHelper.SaveXMLToPath(dataSource, m_sPath);
			}
			}
			} //timer
		}

		/// <summary>
		/// Expands each work order into one clone per BOM node, at any depth, whose assembly type
		/// is listed in the definition. The work order list is iterated without a null check, so
		/// this layout requires work orders to be set.
		/// </summary>
		private WorkOrderList BreakWorkOrdersIntoAssemblies()
		{
			WorkOrderList retval = new WorkOrderList();
			foreach (WorkOrder oWO in m_oWorkOrders)
			{
				//Get the BOM information from the database.  This could be done once during the object creation.
				MultilevelBomList bomList = MultilevelBom.GetMultilevelBillOfMaterials(m_oDA.GetBOMForLineItem(oWO.LineItemID));
				// Starts at 1 for each source work order and is passed by ref, so the recursive
				// walk numbers that work order's clones 1, 2, 3 and onward across its whole tree.
				int iCurrentWO = 1;
				foreach (MultilevelBom bom in bomList)
				{
					ProcessWorkOrderAssembly(oWO, bom, ref retval, ref iCurrentWO);
				}
			}
			return retval;
		}
		/// <summary>
		/// Works like the assembly expansion but is keyed on part numbers: a clone is added for
		/// each part in each node that appears in the definition's part list, and Position is left
		/// unchanged.
		/// </summary>
		private WorkOrderList BreakWorkOrdersIntoParts()
		{
			WorkOrderList retval = new WorkOrderList();
			foreach (WorkOrder oWO in m_oWorkOrders)
			{
				//Get the BOM information from the database.  This could be done only once.
				MultilevelBomList bomList = MultilevelBom.GetMultilevelBillOfMaterials(m_oDA.GetBOMForLineItem(oWO.LineItemID));
				foreach (MultilevelBom bom in bomList)
				{
					ProcessWorkOrderAssemblyForParts(oWO, bom, ref retval);
				}
			}
			return retval;
		}

		/// <summary>
		/// Linear scan of the definition's parts using ordinal, case-sensitive string equality.
		/// Returns false when the part list is empty.
		/// </summary>
		private bool DefinitionContainsPart(string PartNumber)
		{
			bool retval = false;
			for(int i=0; i<m_oDefinition.Parts.Count; i++)
			{
				if (m_oDefinition.Parts[i].PartNumber == PartNumber)
				{
					retval = true;
					break;
				}
			}
			return retval;
		}

		/// <summary>
		/// Checks the node's own parts first and then recurses into each child, so clones come out
		/// in depth-first pre-order. A node holding two listed parts yields two clones of the same
		/// work order pointing at the same node.
		/// </summary>
		private void ProcessWorkOrderAssemblyForParts(WorkOrder oWO, MultilevelBom bom, ref WorkOrderList retval)
		{
			foreach(MultilevelBomPart part in bom.Parts)
			{
				if (DefinitionContainsPart(part.ID))
				{
 					// The clone carries the BOM node it came from, but GeneratePartDataSource
 					// writes only the common work order fields, not the node.
 					WorkOrder oNewWO = (WorkOrder)oWO.CloneMe();
					oNewWO.MultiLevelBom = bom;
					retval.Add(oNewWO);
				}
			}

			for(int i=0; i<bom.Count; i++)
			{
				MultilevelBom child = (MultilevelBom)bom[i];
				ProcessWorkOrderAssemblyForParts(oWO, child, ref retval);
			}
		}

		/// <summary>
		/// A node matches when its BomAssemblyType is in the definition's Assemblies list. A node
		/// is tested before its children, so a parent's clone gets a lower Position than its
		/// subassemblies' clones. For example, if the root matches, child A does not, and a
		/// grandchild under A matches, the root gets 1 and the grandchild gets 2.
		/// </summary>
		private void ProcessWorkOrderAssembly(WorkOrder oWO, MultilevelBom bom, ref WorkOrderList retval, ref int iCurrentWO)
		{
			if (m_oDefinition.Assemblies.Contains(bom.BomAssemblyType))
			{
				WorkOrder oNewWO = (WorkOrder)oWO.CloneMe();
				oNewWO.Position = iCurrentWO++;
				oNewWO.MultiLevelBom = bom;
				retval.Add(oNewWO);
			}

			for(int i=0; i<bom.Count; i++)
			{
				MultilevelBom child = (MultilevelBom)bom[i];
				ProcessWorkOrderAssembly(oWO, child, ref retval, ref iCurrentWO);
			}
		}

		/// <summary>
		/// Writes CalnoVioData/WorkOrders with one WorkOrder element per work order; a null list
		/// produces only the two empty wrapper elements. m_oReport must be non-null, because its
		/// Name is read for the timer message.
		/// </summary>
		private void GenerateWorkOrderDataSource(XmlTextWriter writer)
		{
			using (ViewPerformanceTimer surpressWarning = new ViewPerformanceTimer("GenerateWorkOrderDataSource", "Generated data source for work orders for report " + m_oReport.Name))
			{
			writer.WriteStartElement("CalnoVioData");
			writer.WriteStartElement("WorkOrders");
			if (m_oWorkOrders != null)
			{
				for(int i=0; i<m_oWorkOrders.Count; i++)
				{
					WorkOrder oWO = (WorkOrder)m_oWorkOrders[i];
					// With tracking on, the source work order itself is not written. Its split
					// work orders, fetched by line item ID, are written in its place, so one
					// source can produce zero or several WorkOrder elements.
					if (m_oDefinition.UseTrackWorkOrders)
					{
						//retrieve split wo collection
						WorkOrderList splitWorkOrders = m_oDA.GetSplitWorkOrdersForTracking(oWO.LineItemID);
						//write each wo using original no split logic
						for(int j=0;j<splitWorkOrders.Count;j++)
						{
							WriteWorkOrder(splitWorkOrders[j], writer);
						}
					}
					else
					{
						//write wo using original no split logic
						WriteWorkOrder(oWO, writer);
					}
				}
			}
			// Closes WorkOrders and then CalnoVioData, in the reverse of the order they were
			// opened.
			writer.WriteEndElement();
			writer.WriteEndElement();
			} //timer
		}

		/// <summary>
		/// Writes CalnoVioData with an empty HeaderData element, then a Parts element holding one
		/// Part per expanded work order, each containing only the common work order fields.
		/// </summary>
		private void GeneratePartDataSource(WorkOrderList oWOL, XmlTextWriter writer)
		{
			using (ViewPerformanceTimer surpressWarning = new ViewPerformanceTimer("GeneratePartDataSource", "Generated part data source"))
			{
			writer.WriteStartElement("CalnoVioData");
			writer.WriteStartElement("HeaderData");
			writer.WriteEndElement();
			writer.WriteStartElement("Parts");
			for (int i=0; i<oWOL.Count; i++)
			{
				WorkOrder wo = oWOL[i];
				writer.WriteStartElement("Part");
				WriteWorkOrderData(wo, writer);
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
			writer.WriteEndElement();
			} //timer
		}

		/// <summary>
		/// Writes a HeaderData block naming the selected assembly types. It then writes one
		/// Assembly element per expanded work order, holding the BOM node's name, type, part number
		/// and value, the common work order fields, and the node's instructions.
		/// </summary>
		private void GenerateAssemblyDataSource(WorkOrderList oWOL, XmlTextWriter writer)
		{
			using (ViewPerformanceTimer surpressWarning = new ViewPerformanceTimer("GenerateAssemblyDataSource", "Generated assembly data source"))
			{
			writer.WriteStartElement("CalnoVioData");
			writer.WriteStartElement("HeaderData");
			// With AllInstructions, the header holds a single AssemblyType of All. Otherwise it
			// holds one element per listed type, numbered from zero: AssemblyType0, AssemblyType1
			// and so on.
			if (m_oDefinition.AllInstructions)
			{
				writer.WriteStartElement("AssemblyType");
				writer.WriteString("All");
				writer.WriteEndElement();
			}
			else
			{
				for(int i=0; i<m_oDefinition.Assemblies.Count; i++)
				{
					writer.WriteStartElement("AssemblyType" + i.ToString());
					writer.WriteString(m_oDefinition.Assemblies[i].ToString());
					writer.WriteEndElement();
				}
			}
			writer.WriteEndElement();

			writer.WriteStartElement("Assemblies");
			for (int i=0; i<oWOL.Count; i++)
			{
				WorkOrder wo = oWOL[i];
				writer.WriteStartElement("Assembly");

				writer.WriteStartElement("AssemblyName");
				// Every clone in this list got its MultiLevelBom from ProcessWorkOrderAssembly,
				// which is why the node can be read here without a check.
				writer.WriteString(wo.MultiLevelBom.Name);
				writer.WriteEndElement();

				writer.WriteStartElement("AssemblyType");
				writer.WriteString(wo.MultiLevelBom.BomAssemblyType.ToString());
				writer.WriteEndElement();

				writer.WriteStartElement("AssemblyPartNumber");
				writer.WriteString(wo.MultiLevelBom.PartNumber);
				writer.WriteEndElement();				

				writer.WriteStartElement("AssemblyValue");
				writer.WriteString(wo.MultiLevelBom.Value.ToString());
				writer.WriteEndElement();				

				WriteWorkOrderData(wo, writer);

				// With AllInstructions, every instruction is written under its own name. Otherwise
				// only the instruction types named in the definition are written, in numbered
				// slots.
				if (m_oDefinition.AllInstructions)
				{
					foreach(MultilevelBomInstruction instruction in wo.MultiLevelBom.Instructions)
					{
						// Spaces and slashes are removed from the instruction name before it is
						// used as the element name; for example, "Grid Type/Style" becomes
						// "GridTypeStyle".
						string instructionName = instruction.Name.Replace(" ", "").Replace("/", "");
						writer.WriteStartElement(instructionName);
						writer.WriteString(Convert.ToString(instruction.Value));
						writer.WriteEndElement();
					}
				}
				else
				{
					// For a MaxOccurs of one or more, each definition instruction produces exactly
					// MaxOccurs elements, named by the type plus 1 through MaxOccurs. Matches fill
					// the first slots and blanks pad the rest.
					foreach(DataDefinitionInstruction oDDI in m_oDefinition.DataDefinitionInstructions)
					{
						int max = oDDI.MaxOccurs;
						int curCount = 0;

						foreach(MultilevelBomInstruction instruction in wo.MultiLevelBom.Instructions)
						{
							if (instruction.InstructionType.ToString() == oDDI.InstructionType.ToString())
							{
								curCount++;
								string val = string.Empty;

								try
								{
									// A numeric value is converted to a fraction string at 1/64
									// precision, rounding up to the nearest step. A value that
									// float.Parse rejects, or that makes the conversion throw, is
									// written as its raw string.
									val = GeneralMath.ConvertDecimalToFraction(float.Parse(Convert.ToString(instruction.Value)), 1.0f/64.0f, GeneralMath.RoundDirection.UpNearest);
								}
								catch
								{
									val = Convert.ToString(instruction.Value);
								}
								// Slot numbers start at 1 and follow the number of matches written
								// so far, for example Width1 then Width2.
								writer.WriteStartElement(instruction.InstructionType.ToString() + curCount.ToString());
								writer.WriteString(val);
								writer.WriteEndElement();
							}
							// The check comes after the write. A type that has more than max
							// matches stops once max numbered elements have been written.
							if (curCount >= max)
							{
								break;
							}
						}
						// Moves curCount from the last filled slot to the first empty one. With
						// MaxOccurs 3 and two matches, curCount goes from 2 to 3 and the loop
						// writes one blank slot 3. With no matches it writes blanks 1 to 3; with
						// three matches it becomes 4 and nothing is padded.
						curCount ++;
						//print blanks if we are short
						for(int j=curCount; j<=max; j++)
						{
							writer.WriteStartElement(oDDI.InstructionType.ToString() + j.ToString());
							writer.WriteString(string.Empty);
							writer.WriteEndElement();
						}
					}
				}
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
			writer.WriteEndElement();
			} //timer
		}

		/// <summary>
		/// Wraps the common fields in a WorkOrder element for the plain work order layout.
		/// </summary>
		private void WriteWorkOrder(WorkOrder oWO, XmlTextWriter writer)
		{
			writer.WriteStartElement("WorkOrder");
			WriteWorkOrderData(oWO, writer);
			writer.WriteEndElement();
		}

		/// <summary>
		/// Writes the fields shared by all layouts as children of whatever element the caller has
		/// open; the caller opens and closes that wrapper.
		/// </summary>
		private void WriteWorkOrderData(WorkOrder oWO, XmlTextWriter writer)
		{
			writer.WriteStartElement("Category");
			writer.WriteString(oWO.Category);
			writer.WriteEndElement();

			writer.WriteStartElement("CompletedDate");
			// Dates go through ToShortDateString, so this and every other date field below follow
			// the current culture's short date format.
			writer.WriteString(oWO.CompletedDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("ConfiguratorType");
			writer.WriteString(oWO.ConfiguratorType.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("PurchaseStatus");
			writer.WriteString(oWO.CurrentPurchaseStatus.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("ScheduledStatus");
			writer.WriteString(oWO.CurrentScheduledStatus.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("Description");
			writer.WriteString(oWO.Description);
			writer.WriteEndElement();

			writer.WriteStartElement("GlassCount");
			writer.WriteString(oWO.GlassCount.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("IntegrationStatus");
			writer.WriteString(oWO.IntegrationStatus);
			writer.WriteEndElement();

			writer.WriteStartElement("InvoicedDate");
			writer.WriteString(oWO.InvoicedDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("ItemNumber");
			writer.WriteString(oWO.ItemNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("LineItemID");
			writer.WriteString(oWO.LineItemID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("LineItemMasterID");
			writer.WriteString(oWO.LineItemMasterID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("LineNumber");
			writer.WriteString(oWO.LineNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("Location");
			writer.WriteString(oWO.Location);
			writer.WriteEndElement();

			writer.WriteStartElement("ManufacturerLeadTime");
			writer.WriteString(oWO.ManufacturerLeadtime.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("OrderByDate");
			writer.WriteString(oWO.OrderByDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("OrderDate");
			writer.WriteString(oWO.OrderDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("OrderedBy");
			writer.WriteString(oWO.OrderedBy);
			writer.WriteEndElement();

			writer.WriteStartElement("OrderTakenBy");
			writer.WriteString(oWO.OrderTakenBy);
			writer.WriteEndElement();

			writer.WriteStartElement("PKVersion");
			writer.WriteString(oWO.PKVersion.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("PONumber");
			writer.WriteString(oWO.PONumber);
			writer.WriteEndElement();

			writer.WriteStartElement("Position");
			writer.WriteString(oWO.Position.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("ProcurementLeadTime");
			writer.WriteString(oWO.ProcurementLeadtime.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("Quantity");
			writer.WriteString(oWO.Quantity.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("QuantityBackOrdered");
			writer.WriteString(oWO.QuantityBackOrdered.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("QuantityCompleted");
			writer.WriteString(oWO.QuantityCompleted.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("QuantityShipped");
			writer.WriteString(oWO.QuantityShipped.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("QuoteID");
			writer.WriteString(oWO.QuoteID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("QuoteNumber");
			writer.WriteString(oWO.QuoteNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("QuoteStatus");
			writer.WriteString(oWO.QuoteStatus.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("RequestDate");
			writer.WriteString(oWO.RequestDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("Room");
			writer.WriteString(oWO.Room);
			writer.WriteEndElement();

			writer.WriteStartElement("RunName");
			writer.WriteString(oWO.RunName);
			writer.WriteEndElement();

			writer.WriteStartElement("SalesOrderNumber");
			writer.WriteString(oWO.SalesOrderNumber);
			writer.WriteEndElement();

            writer.WriteStartElement("CalculatedShipDate");
            writer.WriteString(oWO.PlanShipDate.ToShortDateString());
            writer.WriteEndElement();

			writer.WriteStartElement("ActualShipDate");
			writer.WriteString(oWO.ShipDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingAddress1");
			writer.WriteString(oWO.ShippingAddress1);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingAddress2");
			writer.WriteString(oWO.ShippingAddress2);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingAddress3");
			writer.WriteString(oWO.ShippingAddress3);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingBranch");
			writer.WriteString(oWO.ShippingBranch);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingCity");
			writer.WriteString(oWO.ShippingCity);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingFax");
			writer.WriteString(oWO.ShippingFax);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingIntegrationID");
			writer.WriteString(oWO.ShippingIntegrationID);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingMethod");
			writer.WriteString(oWO.ShippingMethod);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingMethod2");
			writer.WriteString(oWO.ShippingMethod2);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingMethod2ID");
			writer.WriteString(oWO.ShippingMethod2ID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingName");
			writer.WriteString(oWO.ShippingName);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingPhone");
			writer.WriteString(oWO.ShippingPhone);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingState");
			writer.WriteString(oWO.ShippingState);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingZip");
			writer.WriteString(oWO.ShippingZip);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingZone");
			writer.WriteString(oWO.ShippingZone);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingZone2");
			writer.WriteString(oWO.ShippingZone2);
			writer.WriteEndElement();

			writer.WriteStartElement("ShippingZone2ID");
			writer.WriteString(oWO.ShippingZone2ID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("SplitWorkOrder");
			writer.WriteString(oWO.SplitFlag.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("SplitDate");
			writer.WriteString(oWO.SplittedDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("StartByDate");
			writer.WriteString(oWO.StartByDate.ToShortDateString());
			writer.WriteEndElement();

			writer.WriteStartElement("TotalDealerDue");
			// The "c" format writes the amount as currency in the current culture, here and in
			// TotalDealerExtended.
			writer.WriteString(oWO.TotalDealerDue.ToString("c"));
			writer.WriteEndElement();

			writer.WriteStartElement("TotalDealerExtended");
			writer.WriteString(oWO.TotalDealerExtended.ToString("c"));
			writer.WriteEndElement();

			writer.WriteStartElement("TrackingNumber");
			writer.WriteString(oWO.TrackingNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("TruckingMethod");
			writer.WriteString(oWO.TruckingMethod);
			writer.WriteEndElement();

			writer.WriteStartElement("TruckingMethodID");
			writer.WriteString(oWO.TruckingMethodID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("UOM");
			writer.WriteString(oWO.UOM);
			writer.WriteEndElement();

			writer.WriteStartElement("UserID");
			writer.WriteString(oWO.UserID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("WindowCount");
			writer.WriteString(oWO.WindowCount.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("WorkOrderID");
			writer.WriteString(oWO.WorkOrderID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("WorkOrderIndex");
			writer.WriteString(oWO.WorkOrderIndex.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("WorkOrderNotes");
			writer.WriteString(oWO.WorkOrderNotes);
			writer.WriteEndElement();

			writer.WriteStartElement("WorkOrderNumber");
			writer.WriteString(oWO.WorkOrderNumber);
			writer.WriteEndElement();

			writer.WriteStartElement("WorkOrderQty");
			writer.WriteString(oWO.WorkOrderQty.ToString());
			writer.WriteEndElement();

			// The image is fetched from data access only when the definition asks for it, with one
			// call per written work order at the configured resolution.
			if (m_oDefinition.DisplayImage)
			{
				writer.WriteStartElement("Image");
				writer.WriteString(m_oDA.GetImageForWorkOrder(oWO.LineItemID, m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight));
				writer.WriteEndElement();
			}
			// Pushes this work order's output from the XmlTextWriter into the underlying
			// StringWriter.
			writer.Flush();
		}
	}
}
