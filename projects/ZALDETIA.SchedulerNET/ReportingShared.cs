/*
 * Builds and prints reports and writes the XML data file that shipping-manifest reports read.
 * PrintReport loads a report definition and its subreports, runs it, applies stored printer and
 * page settings and the report's margins, and prints with a timeout from GetReportTimeout; it then
 * deletes the data source files at the given path. GetSubReports collects nested subreports from
 * the database recursively. GenerateShippingManifestXmlAll loads the work orders of a shipment
 * list through a view, then writes one ShippingManifest element per shipment. Each work order is
 * written by one of the two GenerateWorkOrder overloads, and the view-based overload adds the
 * extra view columns.
 */
#region Imports

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Xml;

using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.ActiveReports;
using ZALDETIA.Errorhandler;
using ZALDETIA.View;
using ReportingShared;

#endregion

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Stateless static helpers; every method works only on its arguments and on what
	/// BaseDataAccess returns.
	/// </summary>
	public static class ReportingShared
	{
		#region Print

		/// <summary>
		/// Returns true after printing. On any exception the result is false, and the error is
		/// shown in an ErrorHandler dialog when InBackground is false or rethrown when it is true.
		/// When BaseDataAccess is given, the finally block deletes the data source files under Path
		/// whether printing succeeded or not. Without BaseDataAccess, subreports come from
		/// AllActiveReports and the print timeout is 0.
		/// </summary>
		public static bool PrintReport(string Path, string ReportName, string XMLDefinition,
		string RecordSetPattern, ArrayList AllActiveReports, System.Drawing.Printing.PrinterSettings PrinterSetting,
		bool InBackground, string sReportPrinterSettings, string sReportPageSettings,
		ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences,
		BaseDataAccess BaseDataAccess)
		{
			ViewPerformanceTimer viewTimer;

			bool success = true;

			try
			{
				// The wrapper is built from the definition XML and record set pattern, with Path
				// as the data source location that the finally block later cleans up.
				ActiveReportWrapper Report = new ActiveReportWrapper(LayoutType, ScriptReferences, XMLDefinition, false, RecordSetPattern, Path);
				ActiveReportDocument ARDocument;
				ActiveReportPageSettings PageSettings;

				// With database access, only the subreports that this report and its subreports
				// reference are fetched, and LoadSubReports is skipped when none are found.
				// Otherwise the caller's full list is passed in.
				if (BaseDataAccess != null)
				{
					ArrayList GetSubReports = new ArrayList();
					GetSubReports = ReportingShared.GetSubReports(Path, Report, BaseDataAccess);
					if (GetSubReports.Count > 0)
					{
						Report.LoadSubReports(Path, true, GetSubReports);
					}
				}
				else
				{
					Report.LoadSubReports(Path, true, AllActiveReports);
				}

				// The document is taken before RunReport so that its printer and name are set
				// before the report is run.
				ARDocument = Report.GetDocument();

				// Fixed-layout documents get an empty printer name. Other layouts take the
				// caller's printer only when MyUtilities.GetValidPrinter accepts it; otherwise the
				// document keeps its own printer name.
				if (ARDocument.LayoutType.Equals(ActiveReportLayoutType.FIXED))
				{
					ARDocument.PrinterName = string.Empty;
				}
				else
				{
					if (MyUtilities.GetValidPrinter(PrinterSetting.PrinterName))
					{
						ARDocument.PrinterName = PrinterSetting.PrinterName;
					}
				}

				ARDocument.DocumentName = ReportName;

				// The timer wraps only RunReport, so the logged time covers running the report and
				// not printing it.
				using (viewTimer = new ViewPerformanceTimer("PrintReport", "Ran the report " + ReportName))
				{
					Report.RunReport(false);
				}

				// Stored printer settings replace the caller's object, but the caller's printer
				// name and copy count are carried over, so the chosen printer and number of copies
				// still apply.
				if (sReportPrinterSettings.Length > 0)
				{
					System.Drawing.Printing.PrinterSettings DefaultSetting;
					DefaultSetting = new System.Drawing.Printing.PrinterSettings();
					System.Drawing.Printing.PrinterSettings DeSerializeSetting = Printers.DeserializeReportPrinterSettings(sReportPrinterSettings);
					DeSerializeSetting.PrinterName = PrinterSetting.PrinterName;
					DeSerializeSetting.Copies = PrinterSetting.Copies;
					PrinterSetting = DeSerializeSetting;
				}

				// Stored page settings override only color, orientation, paper size, paper source
				// and resolution. Margins are set below from the report in all cases.
				if (sReportPageSettings.Length > 0)
				{
					System.Drawing.Printing.PageSettings TempPageSetting;
					TempPageSetting = new System.Drawing.Printing.PageSettings();
					TempPageSetting = Printers.DeserializeReportPageSettings(sReportPageSettings);
					PrinterSetting.DefaultPageSettings.Color = TempPageSetting.Color;
					PrinterSetting.DefaultPageSettings.Landscape = TempPageSetting.Landscape;
					PrinterSetting.DefaultPageSettings.PaperSize = TempPageSetting.PaperSize;
					PrinterSetting.DefaultPageSettings.PaperSource = TempPageSetting.PaperSource;
					PrinterSetting.DefaultPageSettings.PrinterResolution = TempPageSetting.PrinterResolution;
				}

				// System.Drawing margins are in hundredths of an inch, so each report margin is
				// multiplied by 100 and truncated; a margin of 0.5 becomes 50.
				PageSettings = Report.PageSettings;
				PrinterSetting.DefaultPageSettings.Margins.Bottom = (int)(PageSettings.BottomMargin * 100f);
				PrinterSetting.DefaultPageSettings.Margins.Top = (int)(PageSettings.TopMargin * 100f);
				PrinterSetting.DefaultPageSettings.Margins.Left = (int)(PageSettings.LeftMargin * 100f);
				PrinterSetting.DefaultPageSettings.Margins.Right = (int)(PageSettings.RightMargin * 100f);
				//Print with default settings
				ARDocument.PrinterSettings = PrinterSetting;
				// PageCount is read after RunReport, so the timeout grows with the size of the
				// rendered document.
				int intPrintTimeout = BaseDataAccess == null ? 0 : GetReportTimeout(BaseDataAccess.SchedulerConfiguration, ARDocument.PageCount);
				ARDocument.PrintDocument(false, false, false, intPrintTimeout);
			}
			catch (System.Reflection.TargetInvocationException e)
			{
				// Handled the same way as the general catch below. In the foreground the user sees
				// the dialog and the method returns false. In the background the exception reaches
				// the caller, and the finally block still runs.
				success = false;
				if (!InBackground)
				{
					ErrorHandler ErrorFrm = new ErrorHandler(e);
					ErrorFrm.ShowDialog();
				}
				else
				{
					// Background printing used to show an error screen... that's NOT what we want on a background thread!
					throw e;
				}
			}
			catch (Exception ex)
			{
				success = false;
				if (!InBackground)
				{
					ErrorHandler ErrorFrm = new ErrorHandler(ex);
					ErrorFrm.ShowDialog();
				}
				else
				{
					// Background printing used to show an error screen... that's NOT what we want on a background thread!
					throw ex;
				}
			}
			finally
			{
				// Runs on success and failure alike, so the data source files at Path are removed
				// even when printing throws.
				if (BaseDataAccess != null)
				{
					ViewReportingLogic oViewReportingLogic = new ViewReportingLogic(BaseDataAccess, BaseDataAccess.SchedulerConfiguration);
					oViewReportingLogic.AddDataSourcePath(Path);
					oViewReportingLogic.DeleteDataSourceFiles();
				}
			}

			return success;
		}

		#endregion

		/// <summary>
		/// Returns a flat list of the SchedulerActiveReport records that rpt uses, directly or
		/// through its subreports. The direct subreports come first, followed by the descendants of
		/// each one in turn. A subreport used in more than one place appears once per use. If rpt
		/// names no subreports, the list is empty.
		/// </summary>
		public static ArrayList GetSubReports(string Path, ActiveReportWrapper rpt, BaseDataAccess BaseDataAccess)
		{
			ArrayList names = new ArrayList();
			ArrayList subreports = new ArrayList();
			// Each subreport name is formatted into a clause such as Name = 'Totals'. The clauses
			// are joined with OR, so one database query returns all direct subreports.
			List<string> SubReportNames = rpt.GetSubReportNames("Name = '{0}'");
			if (SubReportNames != null && SubReportNames.Count > 0)
			{
				subreports = BaseDataAccess.GetAllScheduleActiveSubReports(string.Join(" OR ", SubReportNames.ToArray()));
				// The clone keeps the direct subreports at the front while the loop appends each
				// one's own subreports after them.
				names = (ArrayList)subreports.Clone();
				foreach (SchedulerActiveReport subreport in subreports)
				{
					ActiveReportWrapper ActiveReport = new ActiveReportWrapper(rpt.LayoutType, subreport.ScriptReferences, subreport.Definition, false, subreport.RecordSetPattern, Path);
					// Each subreport is wrapped with the parent's layout type so its own subreport
					// names can be read. The recursion ends at reports that name no subreports.
					names.AddRange(GetSubReports(Path, ActiveReport, BaseDataAccess));
				}
			}
			return names;
		}

		/// <summary>
		/// Passing Guid.Empty as the quote ID turns off the quote filter in the full overload.
		/// </summary>
		public static void GenerateShippingManifestXmlAll(string Path, ShipmentList oShipmentList, int ViewID, int Type,
		 BaseDataAccess BaseDataAccess)
		{
			GenerateShippingManifestXmlAll(Path, oShipmentList, ViewID, Type, System.Guid.Empty, BaseDataAccess);
		}

		/// <summary>
		/// Writes the manifest XML for every shipment to the file at Path. When QuoteID is not
		/// empty, only work orders of that quote are written. ShowCreditOnHold adds a per-client
		/// CreditOnHold element. dropNumber limits the loaded orders to one drop, and
		/// customerSignature adds a Customer element under Signatures.
		/// </summary>
		public static void GenerateShippingManifestXmlAll(string Path, ShipmentList oShipmentList, int ViewID, int Type,
		 Guid QuoteID, BaseDataAccess BaseDataAccess, bool ShowCreditOnHold = false, Nullable<int> dropNumber = null, Signature customerSignature = null)
		{
			int fieldCount = 0;
			IView oView;
			// With a view ID, the default packing-slip fields come first and the chosen view's
			// fields are appended after them. fieldCount records where the appended fields start,
			// which the view-based GenerateWorkOrder needs to find them.
			if (ViewID != 0)
			{
				oView = ShippingView.GenerateDefaultViewPackingSlip(BaseDataAccess.SchedulerConfiguration.DealerSystem);
				fieldCount = oView.Fields.Count;
				IView oBaseView = BaseDataAccess.GetViewByID(ViewID);
				oView.Fields.AddRange(oBaseView.Fields);
			}
			else
			{
				oView = ShippingView.GenerateDefaultViewPackingSlip(BaseDataAccess.SchedulerConfiguration.DealerSystem);
			}
			// Items are cleared before GetOrdersForWorkOrderGroup runs, so the loops below see
			// only the work orders loaded for these shipments.
			oView.ViewItems.Clear();

			List<Guid> oWorkOrderGroupIDs = new List<Guid>();
			// Only the ID list filled through the ref parameter is used here. The returned filter
			// string is ignored.
			GetWorkOrderGroupsFromShipment(oShipmentList, ref oWorkOrderGroupIDs);

			string adHocWhere = string.Empty;
			// With this setting on, work orders whose ManifestPrinted flag is set are left out; a
			// NULL flag counts as not printed.
			if (BaseDataAccess.SchedulerConfiguration.PreventPrintingShippingPaperworkWhenPrinted)
			{
				adHocWhere = " AND ISNULL(WorkOrders.ManifestPrinted,0) = 0 ";
			}

			// The drop number is an int, so appending it as text can only add a number to the
			// filter; for drop 3 the clause is " AND WorkOrderGroups.DropNumber = 3".
			if (Nullable.Equals(dropNumber, null) == false)
			{
				adHocWhere = adHocWhere + " AND WorkOrderGroups.DropNumber = " + dropNumber.Value.ToString();
			}

			// Loads one view item per work order into oView.ViewItems, filtered by the group IDs,
			// the ad hoc clause and Type. Each item's Tag holds the WorkOrder read below.
			BaseDataAccess.GetOrdersForWorkOrderGroup(oView, oWorkOrderGroupIDs, adHocWhere, Type);

			// The writer is closed in a finally block, so an exception below does not leave the
			// file open.
			XmlTextWriter myXmlTextWriter = new XmlTextWriter(Path, null);
			try
			{

			//Opens the document
			myXmlTextWriter.Formatting = Formatting.Indented;
			myXmlTextWriter.WriteStartElement("ShippingManifests");

			// One ShippingManifest element is written per shipment, and every shipment reads the
			// same set of loaded view items.
			for (int shipNum = 0; shipNum < oShipmentList.Count; shipNum++)
			{
				Shipment oShip = oShipmentList[shipNum];
				WorkOrderList oWorkOrders = new WorkOrderList();

				// Without a view ID, only the items whose group belongs to this shipment are kept.
				// They are sorted by drop number (descending when DropNumDescShippingManifest is
				// set), then quote, line and work order number.
				if (ViewID == 0)
				{
					for (int viewNum = 0; viewNum < oView.ViewItems.Count; viewNum++)
					{
						WorkOrder oItem = ((WorkOrderViewTag)((ViewItem)oView.ViewItems[viewNum]).Tag).WorkOrder;
						for (int ogNum = 0; ogNum < oShip.WorkOrderGroups.Count; ogNum++)
						{
							WorkOrderGroup oGroup = oShip.WorkOrderGroups[ogNum];
							if (oItem.WorkOrderGroupID == oGroup.ID)
							{
								oWorkOrders.Add(oItem);
								break;
							}
						}
					}

					oWorkOrders.ClearSortOrder();
					if (BaseDataAccess.SchedulerConfiguration.DropNumDescShippingManifest)
					{
						oWorkOrders.AddSortColumn(new WorkOrder.clsSortByDropNumberDesc());
					}
					else
					{
						oWorkOrders.AddSortColumn(WorkOrder.SortByDropNumber);
					}
					oWorkOrders.AddSortColumn(WorkOrder.SortByQuoteNumber);
					oWorkOrders.AddSortColumn(WorkOrder.SortByLineNumber);
					oWorkOrders.AddSortColumn(WorkOrder.SortByWorkOrderNumber);
					oWorkOrders = oWorkOrders.SortMe();
				}

				//write out shipment records
				myXmlTextWriter.WriteStartElement("ShippingManifest");

				myXmlTextWriter.WriteStartElement("Signatures");

				// Signatures is always written, but it is empty when no signature is given.
				if (customerSignature != null)
				{
					myXmlTextWriter.WriteStartElement("Customer");
					myXmlTextWriter.WriteElementString("Name", customerSignature.Name);
					myXmlTextWriter.WriteElementString("Width", customerSignature.ImageWidth.ToString());
					myXmlTextWriter.WriteElementString("Height", customerSignature.ImageHeight.ToString());
					myXmlTextWriter.WriteElementString("Image", customerSignature.ImageData);
					// The signing time uses the invariant culture and a fixed pattern, so the
					// report gets the same text on any machine. The dates written per work order
					// use the current culture.
					myXmlTextWriter.WriteElementString("Date", customerSignature.SigningTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteEndElement();

				myXmlTextWriter.WriteStartElement("Header");

				ReportingHelper.GenerateShipmentInfo(myXmlTextWriter, oShip, BaseDataAccess);

				myXmlTextWriter.WriteEndElement();

				// Holds the line item IDs already written for the current group. It is cleared
				// whenever the group changes, so only one work order per line item is written
				// within a run of items from the same group.
				List<Guid> lineItemsCovered = new List<Guid>();

				//start new list (if there's going to be another one)
				myXmlTextWriter.WriteStartElement("WorkOrders");

				// The starting group is a new WorkOrderGroup, so the first item always goes
				// through the group lookup.
				WorkOrderGroup group = new WorkOrderGroup();
				WorkOrderGroupList wogList = new WorkOrderGroupList();
				List<WorkOrder> acceptedOrders = new List<WorkOrder>();

				if (ViewID == 0)
				{
					for (int itemNum = 0; itemNum < oWorkOrders.Count; itemNum++)
					{
						WorkOrder oItem = oWorkOrders[itemNum];
						bool covered = false;

						// Only the group of the previous item is remembered. If sorting splits one
						// group's items, the group is looked up again, its comment restarts and
						// its covered line items are reset.
						if (group.ID != oItem.WorkOrderGroupID)
						{
							lineItemsCovered.Clear();
							for (int i = 0; i < oShip.WorkOrderGroups.Count; i++)
							{
								group = oShip.WorkOrderGroups[i];
								if (oItem.WorkOrderGroupID == group.ID)
								{
									group.Comment = oItem.Comment;
									break;
								}
								else
								{
									group = new WorkOrderGroup();
									group.Comment = oItem.Comment;
								}
							}
						}
						else
						{
							// When the next item is in the same group, its comment is appended on
							// a new line. Items with comments "A" and "B" give a group comment of
							// "A", a newline, and "B". The comment is stored on the shipment's
							// group object itself.
							if (oItem.Comment.Length > 0)
							{
								if (group.Comment.Length > 0)
								{
									group.Comment += Environment.NewLine;
								}
								group.Comment += oItem.Comment;
							}
						}

						for (int i = 0; i < lineItemsCovered.Count; i++)
						{
							if (oItem.LineItemID == lineItemsCovered[i])
							{
								covered = true;
								break;
							}
						}
						// wogList and acceptedOrders are filled together, so index n of each
						// refers to the same accepted item. A group appears once for each work
						// order accepted from it.
						if (!covered)
						{
							lineItemsCovered.Add(oItem.LineItemID);
							group.WorkOrders.Add(oItem);
							acceptedOrders.Add(oItem);
							wogList.Add(group);
						}
					}

					// first, we have to fill in the Quote ID from the work order
					Dictionary<Guid, bool> oCachedClientCreditHoldLookup = new Dictionary<Guid, bool>();
					// The quote filter is applied after de-duplication here, so an item skipped
					// for its quote still counts as covered for its line item.
					for (Int32 groupIndex = 0; groupIndex < wogList.Count; groupIndex++)
					{
						WorkOrderGroup oWorkOrderGroup = wogList[groupIndex];
						// Each group entry writes the work order accepted with it, using the
						// group-level quantities.
						WorkOrder oWorkOrder = acceptedOrders[groupIndex];
						// The quote ID is filled in lazily from the line item, and work orders of
						// another quote are skipped.
						if (QuoteID != System.Guid.Empty && oWorkOrder.QuoteID == System.Guid.Empty)
						{
							List<Guid> loadLineItems = new List<Guid>();
							loadLineItems.Add(oWorkOrder.LineItemID);
							oWorkOrder.QuoteID = BaseDataAccess.GetQuoteIDForLineItems(loadLineItems);
						}
						if (QuoteID != System.Guid.Empty && oWorkOrder.QuoteID != QuoteID)
						{
							continue;
						}
						myXmlTextWriter.WriteStartElement("WorkOrder");

						// The cache is per call and keyed by client ID. Each client's credit hold
						// is read from the database once per call, however many work orders it
						// has.
						if (ShowCreditOnHold)
						{
							if (!oCachedClientCreditHoldLookup.ContainsKey(oWorkOrderGroup.ClientID))
							{
								//We need a cached Dictionary, because this is hitting the database way too much.
								bool CreditOnHold = BaseDataAccess.GetClientCreditHold(oWorkOrderGroup.ClientID);
								oCachedClientCreditHoldLookup.Add(oWorkOrderGroup.ClientID, CreditOnHold);
							}

							myXmlTextWriter.WriteStartElement("CreditOnHold");
							myXmlTextWriter.WriteString(oCachedClientCreditHoldLookup[oWorkOrderGroup.ClientID].ToString());
							myXmlTextWriter.WriteEndElement();
						}
						GenerateWorkOrder(myXmlTextWriter, oWorkOrder, oWorkOrderGroup, oShip, BaseDataAccess);
						myXmlTextWriter.WriteEndElement();
					}
				}
				else
				{
					// With a view ID, items are written in loaded order and are not filtered by
					// shipment. An item whose group is not in this shipment is written with a new
					// empty WorkOrderGroup.
					for (int viewNum = 0; viewNum < oView.ViewItems.Count; viewNum++)
					{
						ViewItem oViewItem = (ViewItem)oView.ViewItems[viewNum];
						WorkOrder oItem = ((WorkOrderViewTag)oViewItem.Tag).WorkOrder;

						// In this branch the quote filter runs before the covered check, so items
						// of other quotes never enter lineItemsCovered.
						if (QuoteID != System.Guid.Empty && oItem.QuoteID == System.Guid.Empty)
						{
							List<Guid> loadLineItems = new List<Guid>();
							loadLineItems.Add(oItem.LineItemID);
							oItem.QuoteID = BaseDataAccess.GetQuoteIDForLineItems(loadLineItems);
						}
						if (QuoteID != System.Guid.Empty && oItem.QuoteID != QuoteID)
						{
							continue;
						}

						bool covered = false;

						if (group.ID != oItem.WorkOrderGroupID)
						{
							lineItemsCovered.Clear();
							for (int i = 0; i < oShip.WorkOrderGroups.Count; i++)
							{
								group = oShip.WorkOrderGroups[i];
								if (oItem.WorkOrderGroupID == group.ID)
								{
									break;
								}
								else
								{
									group = new WorkOrderGroup();
								}
							}
						}

						for (int i = 0; i < lineItemsCovered.Count; i++)
						{
							if (oItem.LineItemID == lineItemsCovered[i])
							{
								covered = true;
								break;
							}
						}
						// The view-based overload is used, so the appended view columns are
						// written after the standard elements.
						if (!covered)
						{
							lineItemsCovered.Add(oItem.LineItemID);
							myXmlTextWriter.WriteStartElement("WorkOrder");
							GenerateWorkOrder(myXmlTextWriter, group, oViewItem, oView, fieldCount, oShip, BaseDataAccess);
							myXmlTextWriter.WriteEndElement();
						}
					}
				}

				lineItemsCovered = null;

				myXmlTextWriter.WriteEndElement(); //#WorkOrders

				myXmlTextWriter.WriteEndElement(); //#ShippingManifest
			}

			myXmlTextWriter.WriteEndElement(); //#ShippingManifests
			myXmlTextWriter.Flush();
			}
			finally
			{
				myXmlTextWriter.Close();
			}
			myXmlTextWriter = null;
		}

		/// <summary>
		/// Fills oWorkOrderGroupIDs with the ID of every group in every shipment, in order. It also
		/// builds a SQL IN clause from the same IDs, each quoted and separated by commas.
		/// </summary>
		private static string GetWorkOrderGroupsFromShipment(ShipmentList oShipmentList, ref List<Guid> oWorkOrderGroupIDs)
		{
			string sWorkOrderGroupIDs = "WorkOrderGroupID in(";
			oWorkOrderGroupIDs = new List<Guid>();
			for (int shipNum = 0; shipNum < oShipmentList.Count; shipNum++)
			{
				Shipment oShip = oShipmentList[shipNum];
				for (int ogNum = 0; ogNum < oShip.WorkOrderGroups.Count; ogNum++)
				{
					WorkOrderGroup oGroup = oShip.WorkOrderGroups[ogNum];
					oWorkOrderGroupIDs.Add(oGroup.ID);
					sWorkOrderGroupIDs = sWorkOrderGroupIDs + "'" + oGroup.ID.ToString() + "',";
				}
			}
			// Drops the trailing comma before closing the list, so two groups give
			// WorkOrderGroupID in('id1','id2').
			sWorkOrderGroupIDs = sWorkOrderGroupIDs.Substring(0, sWorkOrderGroupIDs.Length - 1) + ")";
			return sWorkOrderGroupIDs;
		}

		/// <summary>
		/// Writes the child elements of one WorkOrder element: order fields, bill-to, sold-to and
		/// ship-to addresses, quote header values, quantities, prices and status. DealerSystem and
		/// AllowSplitAssemblies add optional parts. Order-level values come from order, and
		/// shipped, loaded and manufactured quantities come from group. For internal shipments the
		/// order's ship-to fields are overwritten, and that change stays on the order object.
		/// </summary>
		private static void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, TormeVex.Scheduling.WorkOrder order, WorkOrderGroup group,
		Shipment shipment, BaseDataAccess BaseDataAccess)
		{
			// An order without a quote header keeps an empty XmlDocument, and the quote header
			// fields below are read from it.
			XmlDocument quoteHeaderXml = new XmlDocument();
			if (!string.IsNullOrEmpty(order.QuoteHeader))
			{
				quoteHeaderXml.LoadXml(order.QuoteHeader);
			}

			myXmlTextWriter.WriteStartElement("SalesOrderNumber");
			myXmlTextWriter.WriteString(order.SalesOrderNumber);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Warehouse");
			myXmlTextWriter.WriteString(order.Warehouse);
			myXmlTextWriter.WriteEndElement();
			string strWONum = order.WorkOrderNumber;
			// Only the text before the first space is kept; "10452 R2" is written as "10452".
			if (strWONum.IndexOf(" ") >= 0)
			{
				strWONum = strWONum.Substring(0, strWONum.IndexOf(" "));
			}
			myXmlTextWriter.WriteStartElement("LineItemNumber");
			myXmlTextWriter.WriteString(order.LineNumber);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("WorkOrderNumber");
			myXmlTextWriter.WriteString(strWONum);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Series");
			myXmlTextWriter.WriteString(order.Series);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("ContainerCode");
			myXmlTextWriter.WriteString(group.ContainerCode);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Customer");
			myXmlTextWriter.WriteString(order.ClientBillName);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("JobName");
			myXmlTextWriter.WriteString(order.JobName);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("RequestedDate");
			// DateTime.MinValue stands for no date, so those elements are written empty. Set dates
			// use the current culture's short date format.
			if (order.RequestDate != DateTime.MinValue)
			{
				myXmlTextWriter.WriteString(order.RequestDate.ToShortDateString());
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("CompletedDate");
			if (order.CompletedDate != DateTime.MinValue)
			{
				myXmlTextWriter.WriteString(order.CompletedDate.ToShortDateString());
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("OrderDate");
			if (order.OrderDate != DateTime.MinValue)
			{
				myXmlTextWriter.WriteString(order.OrderDate.ToShortDateString());
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("TrackingNumber");
			if (order.TrackingNumber != "")
			{
				myXmlTextWriter.WriteString(order.TrackingNumber);
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Comment");
			if (group.Comment != "")
			{
				myXmlTextWriter.WriteString(group.Comment);
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("WOComment");
			if (order.Comment != "")
			{
				myXmlTextWriter.WriteString(order.Comment);
			}
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("BillTo");
			myXmlTextWriter.WriteStartElement("Name");
			myXmlTextWriter.WriteString(order.BillName);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address1");
			myXmlTextWriter.WriteString(order.BillAddress1);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address2");
			myXmlTextWriter.WriteString(order.BillAddress2);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address3");
			myXmlTextWriter.WriteString(order.BillAddress3);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("City");
			myXmlTextWriter.WriteString(order.BillCity);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("State");
			myXmlTextWriter.WriteString(order.BillState);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Zip");
			myXmlTextWriter.WriteString(order.BillZip);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Phone");
			myXmlTextWriter.WriteString(order.BillPhone);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Fax");
			myXmlTextWriter.WriteString(order.BillFax);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("SoldTo");
			myXmlTextWriter.WriteStartElement("Name");
			myXmlTextWriter.WriteString(order.ShippingName);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address1");
			myXmlTextWriter.WriteString(order.ShippingAddress1);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address2");
			myXmlTextWriter.WriteString(order.ShippingAddress2);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address3");
			myXmlTextWriter.WriteString(order.ShippingAddress3);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("City");
			myXmlTextWriter.WriteString(order.ShippingCity);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("State");
			myXmlTextWriter.WriteString(order.ShippingState);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Zip");
			myXmlTextWriter.WriteString(order.ShippingZip);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Phone");
			myXmlTextWriter.WriteString(order.ShippingPhone);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Fax");
			myXmlTextWriter.WriteString(order.ShippingFax);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("ShipTo");
			// For internal shipments with a receiving branch, the branch row replaces the ship-to
			// values. Address3 is cleared because the branch row has no such column. With no
			// branch ID or no row, the order's own ship-to is written.
			if (shipment.IsInternal)
			{
				DataTable receivingBranch = null;
				if (shipment.ReceivingBranchID != 0)
				{
					receivingBranch = BaseDataAccess.GetBranch(shipment.ReceivingBranchID);
				}
				//Replace the shipto fields with the receiving branch info
				if (receivingBranch != null && receivingBranch.Rows.Count > 0)
				{
					order.ShipName = receivingBranch.Rows[0]["Name"].ToString();
					order.ShipAddress1 = receivingBranch.Rows[0]["Address1"].ToString();
					order.ShipAddress2 = receivingBranch.Rows[0]["Address2"].ToString();
					order.ShipAddress3 = string.Empty;
					order.ShipCity = receivingBranch.Rows[0]["City"].ToString();
					order.ShipState = receivingBranch.Rows[0]["State"].ToString();
					order.ShipZip = receivingBranch.Rows[0]["Zip"].ToString();
					order.ShipFax = receivingBranch.Rows[0]["Fax"].ToString();
					order.ShipPhone = receivingBranch.Rows[0]["Phone"].ToString();
				}
			}
			myXmlTextWriter.WriteStartElement("Name");
			myXmlTextWriter.WriteString(order.ShipName);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address1");
			myXmlTextWriter.WriteString(order.ShipAddress1);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address2");
			myXmlTextWriter.WriteString(order.ShipAddress2);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Address3");
			myXmlTextWriter.WriteString(order.ShipAddress3);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("City");
			myXmlTextWriter.WriteString(order.ShipCity);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("State");
			myXmlTextWriter.WriteString(order.ShipState);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Zip");
			myXmlTextWriter.WriteString(order.ShipZip);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Phone");
			myXmlTextWriter.WriteString(order.ShipPhone);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Fax");
			myXmlTextWriter.WriteString(order.ShipFax);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("ShippingComment");
			// Quote header values are read by field name from the parsed header.
			myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderXml, "shipcomment"));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("ShippingMethod");
			myXmlTextWriter.WriteString(order.WOShippingMethod);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("SalesTerms");
			myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderXml, "salesterms"));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Supplied");
			myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderXml, "supplied"));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Screen");
			myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderXml, "screen"));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Freight");
			myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderXml, "freight"));
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("PONumber");
			myXmlTextWriter.WriteString(order.PONumber);
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("QuantityOrdered");
			myXmlTextWriter.WriteString(order.Quantity.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("DropNumber");
			myXmlTextWriter.WriteString(order.DropNumber.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("ShipQuantity");
			myXmlTextWriter.WriteString(group.Quantity.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("LoadQuantity");
			myXmlTextWriter.WriteString(group.QuantityLoaded.ToString());
			myXmlTextWriter.WriteEndElement();

			// Queried once per written work order, for this shipment and line item.
			double quantityBackOrdered = BaseDataAccess.GetNumberOfBackOrdersForLineItemOnShipment(shipment.ID, order.LineItemID);
			myXmlTextWriter.WriteStartElement("QuantityBackOrdered");
			myXmlTextWriter.WriteString(quantityBackOrdered.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("ShippedWOQuantityAllShipments");
			myXmlTextWriter.WriteString(order.QuantityShipped.ToString());
			myXmlTextWriter.WriteEndElement();

			// Quantity left to ship across all shipments; ordered 10 with 4 shipped gives 6.
			double quantityNotShipped = order.Quantity - order.QuantityShipped;
			myXmlTextWriter.WriteStartElement("WOQuantityNotShipped");
			myXmlTextWriter.WriteString(quantityNotShipped.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("Description");
			myXmlTextWriter.WriteString(order.Description);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Image");
			myXmlTextWriter.WriteString(order.LineItemImage.ToString());
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("LIMImage");
			myXmlTextWriter.WriteString(order.LineItemMasterImage.ToString());
			myXmlTextWriter.WriteEndElement();
			// Written raw, without escaping, so the reformatted extra data lands in the output as
			// XML markup and not as text.
			myXmlTextWriter.WriteRaw(BaseDataAccess.ReformatExtraData(order.ExtraDataXML.ToString()));

			myXmlTextWriter.WriteStartElement("QuantityManufactured");
			myXmlTextWriter.WriteString(group.QuantityManufactured.ToString());
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("CustomerPrice");
			// The "N" format uses the current culture; 1234.5 becomes "1,234.50" under en-US.
			myXmlTextWriter.WriteString(order.CustomerPrice.ToString("N"));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("CustomerExtendedPrice");
			myXmlTextWriter.WriteString(order.CustomerExtendedPrice.ToString("N"));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("SalesPerson");
			myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(quoteHeaderXml, "salesperson"));
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("RoomComment");
			myXmlTextWriter.WriteString(order.Room);
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("DeliveryStatus");
			myXmlTextWriter.WriteString(group.DropStatus.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("SkippedDeliveryReason");
			if (group.SkippedDeliveryBackOrderReasonID > 0)
			{
				myXmlTextWriter.WriteString(BaseDataAccess.GetBackOrderReasonByID(group.SkippedDeliveryBackOrderReasonID));
			}
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("SkippedDeliveryComment");
			myXmlTextWriter.WriteString(group.SkippedDeliveryComment);
			myXmlTextWriter.WriteEndElement();

			// Purchase order details are added only for dealer systems.
			if (BaseDataAccess.SchedulerConfiguration.DealerSystem)
			{
				myXmlTextWriter.WriteStartElement("PONumbers");
				myXmlTextWriter.WriteString(order.PONumbers);
				myXmlTextWriter.WriteEndElement();
				myXmlTextWriter.WriteStartElement("POVendor");
				myXmlTextWriter.WriteString(order.POVendor);
				myXmlTextWriter.WriteEndElement();
				myXmlTextWriter.WriteStartElement("POExpectedDate");
				myXmlTextWriter.WriteString(order.POExpectedDate);
				myXmlTextWriter.WriteEndElement();
				myXmlTextWriter.WriteStartElement("LastReceivedDate");
				myXmlTextWriter.WriteString(order.LastReceivedDate);
				myXmlTextWriter.WriteEndElement();
				myXmlTextWriter.WriteStartElement("ActualReceivedDate");
				myXmlTextWriter.WriteString(order.ActualReceivedDate);
				myXmlTextWriter.WriteEndElement();
			}

			// Assemblies is written only when the work order group has at least one assembly
			// sequence. Each entry has its own delivery status and skipped-delivery reason.
			if (BaseDataAccess.SchedulerConfiguration.AllowSplitAssemblies)
			{
				List<AssemblySequence> assemblySequences = BaseDataAccess.GetAssemblySequencesByWorkOrderGroupID(order.WorkOrderGroupID);
				if (assemblySequences.Count > 0)
				{
					myXmlTextWriter.WriteStartElement("Assemblies");
					foreach (AssemblySequence record in assemblySequences)
					{
						myXmlTextWriter.WriteStartElement("Assembly");
						myXmlTextWriter.WriteStartElement("Name");
						myXmlTextWriter.WriteString(record.AssemblyName);
						myXmlTextWriter.WriteEndElement();
						myXmlTextWriter.WriteStartElement("SequenceNumber");
						myXmlTextWriter.WriteString(record.SequenceNumber.ToString());
						myXmlTextWriter.WriteEndElement();
						myXmlTextWriter.WriteStartElement("WorkOrderNumber");
						myXmlTextWriter.WriteString(record.WorkOrderNumber);
						myXmlTextWriter.WriteEndElement();
						myXmlTextWriter.WriteStartElement("Description");
						myXmlTextWriter.WriteString(record.AssemblyDescription);
						myXmlTextWriter.WriteEndElement();
						myXmlTextWriter.WriteStartElement("IsLoaded");
						myXmlTextWriter.WriteString(record.IsLoaded.ToString());
						myXmlTextWriter.WriteEndElement();

						myXmlTextWriter.WriteStartElement("DeliveryStatus");
						myXmlTextWriter.WriteString(record.DeliveryStatus.ToString());
						myXmlTextWriter.WriteEndElement();

						myXmlTextWriter.WriteStartElement("SkippedDeliveryBackOrderReason");
						if (record.SkippedDeliveryBackOrderReasonID > 0)
						{
							myXmlTextWriter.WriteString(BaseDataAccess.GetBackOrderReasonByID(record.SkippedDeliveryBackOrderReasonID));
						}
						myXmlTextWriter.WriteEndElement();

						myXmlTextWriter.WriteStartElement("SkippedDeliveryBackOrderComment");
						myXmlTextWriter.WriteString(record.SkippedDeliveryComment);
						myXmlTextWriter.WriteEndElement();

						myXmlTextWriter.WriteEndElement();
					}

					myXmlTextWriter.WriteEndElement();
				}
			}
		}

		/// <summary>
		/// Writes the standard work order elements, then one element per appended view field. The
		/// element name is the field name, trimmed and stripped of the characters that
		/// EscapeXMLStartElement removes. iStartFrom is the number of default fields that come
		/// before the appended ones.
		/// </summary>
		private static void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, WorkOrderGroup group, ViewItem oViewItem, IView oView, int iStartFrom,
		Shipment shipment, BaseDataAccess BaseDataAccess)
		{
			TormeVex.Scheduling.WorkOrder order = ((WorkOrderViewTag)oViewItem.Tag).WorkOrder;
			GenerateWorkOrder(myXmlTextWriter, order, group, shipment, BaseDataAccess);

			// Counts the default fields of type Text. The index into the field list is shifted by
			// this count to pair each value with its field.
			int fieldBias = 0;
			for (int i = 0; i < iStartFrom; i++)
			{
				if (oView.Fields[i].FieldType == ViewFieldType.Text)
				{
					fieldBias = fieldBias + 1;
				}
			}

			// The last iViewItems values of the item are paired with the appended fields. Take 8
			// fields where the first 5 are defaults, 2 of them Text, and an item with 6 values.
			// Values 3 to 5 then go to fields 5 to 7.
			Int32 iViewItems = oView.Fields.Count - iStartFrom;
			for (int valueNum = oViewItem.Fields.Count - iViewItems; valueNum < oViewItem.Fields.Count; valueNum++)
			{
				IViewValue fieldVal = oViewItem.Fields[valueNum];
				ViewField field = oView.Fields[valueNum + fieldBias];
				myXmlTextWriter.WriteStartElement(EscapeXMLStartElement(field.Name.Trim()));
				myXmlTextWriter.WriteString(fieldVal.Value);
				myXmlTextWriter.WriteEndElement();
			}
		}

		/// <summary>
		/// Removes the characters not allowed in element names ('&amp;', '&lt;', '&gt;', quotes and
		/// backslashes) and spaces, parentheses, slashes, commas and '#'. Example: "Qty (Ea)" becomes
		/// "QtyEa".
		/// </summary>
		private static string EscapeXMLStartElement(string strValue)
		{
			strValue = strValue.Replace("&", "");
			strValue = strValue.Replace("<", "");
			strValue = strValue.Replace(">", "");
			strValue = strValue.Replace("\"", "");
			strValue = strValue.Replace("'", "");
			strValue = strValue.Replace(" ", "");
			strValue = strValue.Replace("(", "");
			strValue = strValue.Replace(")", "");
			strValue = strValue.Replace("/", "");
			strValue = strValue.Replace("\\", "");
			strValue = strValue.Replace(",", "");
			strValue = strValue.Replace("#", "");
			return strValue;
		}

		/// <summary>
		/// Returns 0 without configuration. When PrintReportTimeoutNumberOfPages is positive and
		/// pageCount is positive, the base timeout grows by the base amount for every block of that
		/// many pages. Otherwise the base PrintActiveReportTimeout is returned unchanged.
		/// </summary>
		public static int GetReportTimeout(SchedulerConfiguration schedulerConfig, int? pageCount)
		{
			if (schedulerConfig == null)
			{
				return 0;
			}

			// The product is taken in int before the division, and the result is truncated. A base
			// of 60, a block of 10 pages and 25 pages give 60 + 1500 / 10 = 210.
			if (schedulerConfig.PrintReportTimeoutNumberOfPages > 0 && pageCount != null && pageCount > 0)
			{
				return schedulerConfig.PrintActiveReportTimeout + (int)((double)(pageCount.Value * schedulerConfig.PrintActiveReportTimeout) / schedulerConfig.PrintReportTimeoutNumberOfPages);
			}

			return schedulerConfig.PrintActiveReportTimeout;
		}
	}
}
