using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
	public class WorkOrderManager
	{
		#region class Fields

		public const double BASE_QUANTITY = 1;

		#endregion

		#region private Fields

		BaseDataAccess m_oDataAccess;
		SchedulerConfiguration m_oConfig;

		#endregion

		#region constructors

		public WorkOrderManager(BaseDataAccess dataAccess, SchedulerConfiguration schedulerConfig)
		{
			m_oDataAccess = dataAccess;
			m_oConfig = schedulerConfig;
		}

		#endregion

		#region class Methods

		public WorkOrderList SplitWorkOrders(WorkOrderList workOrders)
		{
			bool b = false;
			return SplitWorkOrders(workOrders, false, ref b);
		}
		/// <summary>
		/// Split the current list of work orders into individual maximum increment work orders for tracking purposes.
		/// In the event that this method is being called from TrackingView, and not manually triggered by the user, supress
		/// all prompts that inquire whether the work orders should actually be split.
		/// </summary>
		/// <param name="bManual">Was this method called manually, via the UI?</param>
		/// <param name="workOrders">The work orders to be split, replacing their collection holders with the split versions</param>
		/// <param name="bRefresh">A bool that is initialized that if anything was split, so TrackingForm knows to refresh its grids. Must be 
		/// passed by reference for the calling method to have the correct bool now.
		/// </param>
		public WorkOrderList SplitWorkOrders(WorkOrderList workOrders, bool bManual, ref bool bRefresh)
		{
			WorkOrderList splitWorkOrders = new WorkOrderList();

			if (workOrders == null || workOrders.Count == 0)
				return splitWorkOrders;

			List<Guid> splitLineItems = new List<Guid>();

			for (int x = 0; x < workOrders.Count; x++)
			{
				WorkOrder order = workOrders[x];

				ConfiguratorTypes ctype = order.ConfiguratorType;
				WorkOrderList list = null;

				// Issue 2802 : ignore returns
				if (!order.IsReturn)
				{
					//Only the below mentioned conditions support multiple unit other order type is restricted to sell only one unit
					if (
						((ctype == ConfiguratorTypes.ModelDefined || ctype == ConfiguratorTypes.CatalogConfigurator)
						&& (m_oDataAccess.GetBOMForLineItem(order.LineItemID) == string.Empty || !m_oDataAccess.IsItemMTO(order.LineItemID)))
						||
						(ctype == ConfiguratorTypes.Electrical && m_oDataAccess.IsInternalRequisitionSendToManufacturing(order.LineItemID) && !m_oDataAccess.IsItemMTO(order.LineItemID))
					)
					{
						//Issue 2851 : Changed the condition from IsReturn to WorkOrderQty to already split for the internal requisition
						if (order.WorkOrderQty == 0)
						{
							// WorkOrderQty of zero means this order has never been split, so it
							// goes through the per-unit split; a nonzero quantity goes to the
							// user-driven split dialog instead.
							list = SplitWorkOrderConfigured(order, bManual, ref bRefresh);
							if (list != null)
								splitWorkOrders.AddRange(list);

						}
						else
						{
							list = SplitWorkOrderNonConfigured(order, ref bRefresh);
							if (list != null)
								splitWorkOrders.AddRange(list);

						}
					}
					else
					{
						// Types outside the single-unit conditions are always split per unit here,
						// regardless of bManual; the recorded line item ID is discarded once the
						// loop ends.
						splitLineItems.Add(order.LineItemID);

						list = SplitWorkOrderConfigured(order, bManual, ref bRefresh); ;
						splitWorkOrders.AddRange(list);
					}
				}
			}

			if (bManual)
				splitLineItems = null;

			return splitWorkOrders;
		}
		public WorkOrderList SplitWorkOrder(WorkOrder order)
		{
			return SplitWorkOrderConfigured(order);
		}

		private WorkOrderList SplitWorkOrderConfigured(WorkOrder order)
		{
			bool b = false;
			return SplitWorkOrderConfigured(order, false, ref b);
		}

		/// <summary>
		/// Split the current work order based on the user's specification.
		/// </summary>
		private WorkOrderList SplitWorkOrderNonConfigured(WorkOrder order, ref bool bRefresh)
		{
			// if this work order has already been split once, then we need to ignore it and continue
			if (order.WorkOrderQty == 1)
			{
				ZALDETIAMessageBox oMsg = new ZALDETIAMessageBox(" WorkOrder #" + order.WorkOrderNumber + " has already been split.", "Warning", MessageBoxButtons.OK);
				oMsg.ShowDialog();
				return null;
			}

			WorkOrderList splitWorkOrders = new WorkOrderList();
			DialogResult result = DialogResult.Cancel;
			FormSplitWorkOrders options = new FormSplitWorkOrders(order);
			result = options.ShowDialog();
			// Any OK from the dialog asks the caller to refresh, even if the data layer later
			// returns no new order.
			bRefresh = bRefresh || result == DialogResult.OK;
			if (result == DialogResult.OK)
			{
				// order is passed by reference and may be replaced by the data layer. The possibly
				// updated original is listed first, then the new piece.
				WorkOrder newOrder = m_oDataAccess.SplitWorkOrders(ref order, options.ArrayListNumber);
				splitWorkOrders.Add(order);
				splitWorkOrders.Add(newOrder);
			}
			// Dispose runs before Close, so Close operates on an already disposed form.
			options.Dispose();
			options.Close();
			options = null;
			return splitWorkOrders;
		}

		private WorkOrderList SplitWorkOrderConfigured(WorkOrder order, bool bManual, ref bool bRefresh)
		{
			WorkOrderList splitWorkOrders = new WorkOrderList();

			DialogResult result = DialogResult.Cancel;

			if (!m_oDataAccess.IsWorkOrderSplit(order.LineItemID))
			{
				//calculate the number of respective work orders that need to be split
				double dblNumber = order.Quantity / BASE_QUANTITY;

				if (bManual) //verify that the user wants to split
				{
					ZALDETIAMessageBox oMsg = new ZALDETIAMessageBox(" WorkOrder #" + order.WorkOrderNumber + " will be split into " + dblNumber + " WorkOrders. Do you wish to continue?",
							"Warning", MessageBoxButtons.OKCancel);
					result = oMsg.ShowDialog();
				}
				else
				{
					result = DialogResult.OK;
				}

				// Cancel is possible only when bManual is true. Automatic calls always proceed and
				// always request a refresh.
				bRefresh = bRefresh || result == DialogResult.OK;

				//If the user wasn't shown the message, assume we should carry on the splitting process with result = OK
				if (result == DialogResult.Cancel)
				{
					return splitWorkOrders;
				}
				else
				{
					double counter = 0;
					double datanum = order.Quantity;

					/* 	The flow of this section has changed from LT-00024: Splitting a work order that has been split before and is closed/refreshed
						Before, if it was split before (and was closed/refreshed) it created a new set of WO and deleted the ones that were previously made. With the
						wocomp this could cause an issue where manually entered information wuold be lost and the WO would be set to unscheduled
						the new structure is the following:
						1. look at order and determine if it has been split before or not with the existing method IsWorkOrderSplitExist()
						2. if it isnt see quantity and create new split and link the values back to the order and newly created split 
						3. if there is a set of orders fetch them from db via GetWorkOrderIDs() and add each of them again
					*/

					if (!m_oDataAccess.IsWorkOrderSplitExist(order.LineItemID))
					{
						counter = 0;
						// Runs ceil(Quantity) times, so a fractional quantity such as 2.5 still
						// yields 3 single-unit orders, numbered "1of2.5" to "3of2.5".
						while (counter < datanum)
						{
							counter++;

							// append the index of the split to the original work order number.
							string newWoNum = order.WorkOrderNumber + " " + counter + "of" + order.Quantity;

							// clone the work order.
							WorkOrder newOrder = order.CloneMe();
							// Zero makes AddSplitWorkOrder treat the clone as a new record rather
							// than an update of the source order.
							newOrder.WorkOrderID = 0;
							newOrder.WorkOrderIndex = (int)counter;
							newOrder.WorkOrderNumber = newWoNum;
							// Marks each clone as one unit, so a later SplitWorkOrderNonConfigured
							// call rejects it as already split.
							newOrder.WorkOrderQty = 1;

							m_oDataAccess.AddSplitWorkOrder(newOrder, false);
							splitWorkOrders.Add(newOrder);
						}
					}
					else
					{
						// Existing splits are re-added from their stored IDs instead of being
						// recreated. This keeps data already entered on them and their scheduled
						// state.
						WorkOrderInfoList workInfoList = m_oDataAccess.GetWorkOrderIDs(order.LineItemID);
						for (int x = 0; x < workInfoList.Count; x++)
						{
							var currentList = workInfoList[x];
							// The caller's order object is overwritten in turn with each split's
							// identity. On return it holds the last split's ID and number, not the
							// original's.
							order.WorkOrderID = currentList.WorkOrderID;
							order.WorkOrderNumber = currentList.WorkOrderNumber;
							order.WorkOrderQty = currentList.WorkOrderQty;
							order.WorkOrderIndex = currentList.WorkOrderIndex;
							m_oDataAccess.AddSplitWorkOrder(order, false);
						}
						// Splits are reloaded from the database so the result reflects what was
						// stored, not the mutated order object.
						splitWorkOrders.AddRange(m_oDataAccess.GetSplitWorkOrdersForTracking(order.LineItemID));
					}

					//set the split flag for future reference
					order.SplitFlag = true;
					// Set only after every split is written. IsWorkOrderSplit then makes later
					// calls skip the split process.
					m_oDataAccess.UpdateSplitFlag(order.LineItemID, true);
				}
			}
			else//there are already splits, so don't go through the splitting process
			{
				if (bManual)
				{
					ZALDETIAMessageBox oMsg = new ZALDETIAMessageBox(" WorkOrder #" + order.WorkOrderNumber + " has already been split.", "Warning", MessageBoxButtons.OK);
					oMsg.ShowDialog();
				}
			}

			return splitWorkOrders;
		}

		/// <summary>
		/// Sets the ship date for all of the selected work orders.
		/// </summary>
		public bool ChangeShipDateNoGui(DateTime date, WorkOrderList workOrders, bool ActualShipdate, string communicationNotes)
		{
			bool bRet = false; //the return value
			// Orders already released to a production run need the user's consent before their
			// ship date changes. Cancel at the prompt leaves dates unchanged and returns false.
			WorkOrderList alreadyScheduled = GetOrdersAlreadyScheduled(workOrders);
			int count = alreadyScheduled.Count;
			if (count > 0)
			{
				if (PromptUserToRemoveOrdersFromSchedule(alreadyScheduled))
				{
					// Only plan ship dates trigger customer communication. The changed-date query
					// runs before SetShipDate, while stored dates still differ from the new one.
					if (!ActualShipdate && m_oConfig.SendShipDateCommunication)
					{
						WorkOrderList workOrdersChangedShipDate = m_oDataAccess.GetWorkOrdersWithChangedShipDate(workOrders, date, ShipDateCheckTypes.ShippedDate);
						m_oDataAccess.SendWorkOrdersToShipDateComQueue(workOrdersChangedShipDate, communicationNotes);
					}

					m_oDataAccess.SetShipDate(workOrders, date, ActualShipdate, communicationNotes);
					bRet = true;
				}
			}
			else
			{
				if (!ActualShipdate && m_oConfig.SendShipDateCommunication)
				{
					WorkOrderList workOrdersChangedShipDate = m_oDataAccess.GetWorkOrdersWithChangedShipDate(workOrders, date, ShipDateCheckTypes.ShippedDate);
					m_oDataAccess.SendWorkOrdersToShipDateComQueue(workOrdersChangedShipDate, communicationNotes);
				}
				m_oDataAccess.SetShipDate(workOrders, date, ActualShipdate, communicationNotes);
				bRet = true;
			}
			// In-memory dates are updated only when the new date was saved, so they match
			// storage when this returns false.
			for (int i = 0; bRet && i < workOrders.Count; i++)
			{
				WorkOrder order = workOrders[i];

				if (ActualShipdate)
				{
					order.ShipDate = date;
				}
				else
				{
					order.PlanShipDate = date;
				}
			}
			return bRet;
		}


		/// <summary>
		/// Changes the scheduled status of the selected works orders.
		/// </summary>
		public bool ChangeStatus(WorkOrderList oWOL)
		{
			return ChangeStatus(oWOL, false);
		}
		public bool ChangeStatus(WorkOrderList oWOL, bool FromTracking)
		{
			bool bRet = false; //the return value

			if (oWOL == null || oWOL.Count <= 0)
			{
				return bRet;
			}

			foreach (WorkOrder order in oWOL)
			{
				// One adjusted order, or one canceled order whose quote starts with "INT", blocks
				// the whole batch before the dialog opens.
				if (order.CurrentScheduledStatus == ScheduledStatus.Adjusted)
				{
					MessageBox.Show("Adjusted work orders can not have their status changed.", "Work Order is Adjusted", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return false;
				}
				if (order.QuoteNumber.StartsWith("INT") && order.CurrentScheduledStatus == ScheduledStatus.Canceled)
				{
					MessageBox.Show("A canceled internal requisition work order cannot have its status changed. Please create a new internal requisition instead.", "", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return false;
				}
			}

			FormChangeStatus form = new FormChangeStatus();
			//display the current schedule status of the work orders
			form.Status = oWOL[0].CurrentScheduledStatus;
			form.IsInShipment = m_oDataAccess.IsInClosedShipment(oWOL[0].WorkOrderID);


			if (form.ShowDialog() == DialogResult.OK)
			{
				ScheduledStatus status = form.Status;

				//after the user has selected a status, change the status of each work order

				// Issue 6220 : created an internal hashset to hold the lineitems that have already been changed already so it doesnt infinitely
				// call and update statuses for its split brothers (only have to run it once for all work orders no need to call it for everything 
				HashSet<Guid> changedLineItems = new HashSet<Guid>();
				foreach (WorkOrder order in oWOL)
				{
					if (order.CurrentScheduledStatus != status)
					{
						// Completion statuses are recorded as a completion scan, and the normal
						// status update is skipped for them.
						if (HandleSpecialScheduledStatus(order, status)) //This is ran first because it stops all the other functionality afterwards and accounts for the split WO
						{
							bRet = true;
						}
						else
						{
							if (FromTracking)
							{
								// Calls from tracking update only this split work order ID; other
								// calls update the order as a whole.
								m_oDataAccess.UpdateScheduledStatusSplitWO(order.WorkOrderID, order.CurrentScheduledStatus, status);
							}
							else
							{
								m_oDataAccess.UpdateScheduledStatus(order, order.CurrentScheduledStatus, status);
							}

							//only if this is a canceled work order should we set the split flag .
							if (status == ScheduledStatus.Canceled)
							{
								//if we haven't seen this work order yet, then set the split flag
								if (!changedLineItems.Contains(order.LineItemID))
								{
									if (!m_oDataAccess.IsWorkOrderSplit(order.LineItemID))
									{
										m_oDataAccess.UpdateSplitFlag(order.LineItemID, true);
									}
									changedLineItems.Add(order.LineItemID);
								}
							}

							bRet = true;
						}
					}
				}

			}
			return bRet;
		}

		public bool ChangeShipMethod(WorkOrderList oWOL)
		{
			bool bRet = false; //the return value

			if (oWOL != null && oWOL.Count > 0)
			{
				WorkOrder oOrder = oWOL[0];
				FormChangeShipMethod form = new FormChangeShipMethod(m_oDataAccess);

				form.LabelText = "New Ship Method";
				form.FormTitle = "Change Ship Method";
				DialogResult result = form.ShowDialog();
				// The chosen method is read but not stored here; only the dialog result decides
				// the return value.
				string sCost = form.ShippingMethod;

				form.Close();
				form.Dispose();


				if (result == DialogResult.OK)
				{
					bRet = true;
				}
			}
			return bRet;
		}

		/// <summary>
		/// Sets the ship date for the select work orders.
		/// </summary>
		public bool ChangeShipDate(WorkOrderList oWOL, bool ActualShipdate)
		{
			bool bRet = false; //the return value

			if (oWOL != null && oWOL.Count > 0)
			{
				WorkOrder oOrder = oWOL[0];
				// Only plan ship dates show the communication notes field, and only when the
				// configuration enables it.
				FormChangeShipDate form = new FormChangeShipDate(!ActualShipdate && m_oConfig.SendShipDateCommunication);
				if (ActualShipdate)
				{
					form.LabelText = "New actual ship date:";
					form.FormTitle = "Change Actual Ship Date";
					// DateTime.MinValue means the date is unset, so the picker opens at the
					// current time instead.
					if (oOrder.ShipDate != DateTime.MinValue)
					{
						form.SelectedDate = oOrder.ShipDate;
					}
					else
					{
						form.SelectedDate = DateTime.Now;
					}
				}
				else
				{
					form.LabelText = "New plan ship date:";
					form.FormTitle = "Change Plan Ship Date";
					if (oOrder.PlanShipDate != DateTime.MinValue)
					{
						form.SelectedDate = oOrder.PlanShipDate;
					}
					else
					{
						form.SelectedDate = DateTime.Now;
					}
				}

				if (form.ShowDialog() == DialogResult.OK)
				{
					bRet = ChangeShipDateNoGui(form.SelectedDate, oWOL, ActualShipdate, form.CommunicationNotes);
				}
			}
			return bRet;
		}

		/// <summary>
		/// Sets the completion date of the select work orders.
		/// </summary>
		public bool ChangeCompletionDate(WorkOrderList oWOL)
		{
			bool bRet = false; //the return value

			if (oWOL != null && oWOL.Count > 0)
			{
				WorkOrder oOrder = oWOL[0];
				FormChangeShipDate form = new FormChangeShipDate(false);
				form.LabelText = "New Completion Date";
				form.FormTitle = "Change Completion Date";
				if (oOrder.CompletedDate != DateTime.MinValue)
				{
					form.SelectedDate = oOrder.CompletedDate;
				}
				else
				{
					form.SelectedDate = DateTime.Now;
				}

				if (form.ShowDialog() == DialogResult.OK)
				{
					WorkOrderList alreadyScheduled = GetOrdersAlreadyScheduled(oWOL);
					int count = alreadyScheduled.Count;
					if (count > 0)
					{
						if (PromptUserToRemoveOrdersFromSchedule(alreadyScheduled))
						{
							m_oDataAccess.SetCompletionDate(oWOL, form.SelectedDate);
							bRet = true;
						}
					}
					else
					{
						m_oDataAccess.SetCompletionDate(oWOL, form.SelectedDate);
						bRet = true;
					}
					for (int i = 0; bRet && i < oWOL.Count; i++)
					{
						WorkOrder order = oWOL[i];
						order.CompletedDate = form.SelectedDate;
						if (!m_oDataAccess.IsWorkOrderSplit(order.LineItemID))
						{
							// Unsplit orders take the displayed value from storage; split orders
							// show the date just chosen as a short date string.
							order.WOCompletedDate = Convert.ToDateTime(m_oDataAccess.GetWorkOrderValue(order.LineItemID, GetWorkOrderValueType.CompletionBy));
						}
						else
						{
							order.WOCompletedDate = form.SelectedDate.Date;
						}
					}
				}
			}

			return bRet;
		}

		/// <summary>
		/// Sets the load date for the selected work orders.
		/// </summary>
		public bool ChangeLoadDate(WorkOrderList oWOL)
		{
			bool bRet = false; //the return value

			if (oWOL != null && oWOL.Count > 0)
			{
				WorkOrder oOrder = oWOL[0];
				FormChangeShipDate form = new FormChangeShipDate(false);
				form.LabelText = "New Load Date";
				form.FormTitle = "Change Load Date";
				if (oOrder.LoadDate != DateTime.MinValue)
				{
					form.SelectedDate = oOrder.LoadDate;
				}
				else
				{
					form.SelectedDate = DateTime.Now;
				}

				if (form.ShowDialog() == DialogResult.OK)
				{
					m_oDataAccess.SetLoadDate(oWOL, form.SelectedDate);
					bRet = true;
					for (int i = 0; i < oWOL.Count; i++)
					{
						WorkOrder order = oWOL[i];
						order.LoadDate = form.SelectedDate;
						if (!m_oDataAccess.IsWorkOrderSplit(order.LineItemID))
						{
							order.WOLoadDate = Convert.ToDateTime(m_oDataAccess.GetWorkOrderValue(order.LineItemID, GetWorkOrderValueType.LoadBy));
						}
						else
						{
							order.WOLoadDate = form.SelectedDate.Date;
						}
					}
				}
			}
			return bRet;
		}

		/// <summary>
		/// Sets the start date for the selected work orders.
		/// </summary>
		public bool ChangeStartDate(WorkOrderList oWOL)
		{
			bool bRet = false; //the return value

			if (oWOL != null && oWOL.Count > 0)
			{
				WorkOrder oOrder = oWOL[0];
				FormChangeShipDate form = new FormChangeShipDate(false);
				form.LabelText = "New Start Date";
				form.FormTitle = "Change Start Date";
				// Unlike the other date dialogs, there is no MinValue check, so an unset start
				// date is passed to the picker as it is.
				form.SelectedDate = oOrder.StartByDate;

				if (form.ShowDialog() == DialogResult.OK)
				{
					WorkOrderList alreadyScheduled = GetOrdersAlreadyScheduled(oWOL);
					int count = alreadyScheduled.Count;
					if (count > 0)
					{
						if (PromptUserToRemoveOrdersFromSchedule(alreadyScheduled))
						{
							m_oDataAccess.SetStartDate(oWOL, form.SelectedDate);
							bRet = true;
						}
					}
					else
					{
						m_oDataAccess.SetStartDate(oWOL, form.SelectedDate);
						bRet = true;
					}
				}
			}
			return bRet;
		}


		/// <summary>
		/// Take care of the special case when something goes from split with is was completed fully 
		/// </summary>
		/// <param name="Order">Work Order passed in that had the split completed</param>
		/// <param name="Status">Status to change the work order to</param>
		bool HandleSpecialScheduledStatus(WorkOrder Order, ScheduledStatus Status)
		{
			var retVal = false;
			int iSectionsComplete = 0;
			string sNewWONum = Order.WorkOrderNumber;
			// Without a split flag or "of" in the number, the " %of%" suffix is appended.
			// Presumably this lets the scan match all of the order's splits, using the "NofM"
			// numbering from SplitWorkOrderConfigured.
			if (!Order.SplitFlag && !sNewWONum.Contains("of"))
				sNewWONum += " %of%";
			switch (Status)
			{
				case ScheduledStatus.CompleteShipped:
					// Returning false when the status is already set sends the caller to the
					// normal update path. ChangeStatus skips equal statuses before calling, so
					// this is a guard only.
					if (Order.CurrentScheduledStatus == ScheduledStatus.CompleteShipped)
						return retVal;
					m_oDataAccess.ScanWorkOrderAsComplete(m_oDataAccess.User.UserID, m_oDataAccess.User.MachineID, sNewWONum,
						String.Empty, String.Empty, true, (int)ScheduledStatus.CompleteShipped, 0, null, null, true, false,
						false, null, null, null, false, true);
					retVal = true;
					break;
				case ScheduledStatus.CompleteReady:
					if (Order.CurrentScheduledStatus == ScheduledStatus.CompleteReady)
						return retVal;
					m_oDataAccess.ScanWorkOrderAsComplete(m_oDataAccess.User.UserID, m_oDataAccess.User.MachineID, sNewWONum,
						String.Empty, String.Empty, true, (int)ScheduledStatus.CompleteReady, iSectionsComplete, null, null, true, false,
						false, null, null, null, false, true);
					retVal = true;
					break;
				default:
					break;
			}
			return retVal;
		}

		/// <summary>
		/// Returns a list of work orders that have already been scheduled.
		/// </summary>
		WorkOrderList GetOrdersAlreadyScheduled(WorkOrderList oWOL)
		{
			WorkOrderList alreadyScheduled = new WorkOrderList();
			for (int i = 0; i < oWOL.Count; i++)
			{
				WorkOrder order = oWOL[i];
				// The data layer returns "None" when no released run holds the line item; any
				// other value is the run's name.
				if (m_oDataAccess.GetReleasedProductionRunForLineItem(order.LineItemID) != "None")
				{
					alreadyScheduled.Add(order);
				}
			}
			return alreadyScheduled;
		}

		/// <summary>
		/// Informs the user that some of the selected work orders have already been scheduled.  Asks if they
		/// want to shift the work orders off the schedule.
		/// </summary>
		bool PromptUserToRemoveOrdersFromSchedule(WorkOrderList alreadyScheduled)
		{
			bool bRet = false; //the return value

			string warningMessage = alreadyScheduled.Count + " of the selected work orders ";
			if (alreadyScheduled.Count == 1)
			{
				warningMessage += "has ";
			}
			else
			{
				warningMessage += "have ";
			}
			warningMessage += "already been released on a schedule.  Do you want to remove each work order from it's respective schedule?";

			// Issue 3012 : Use custom ZALDETIABox so that the message is wordwrapped.
			DialogResult result = ZALDETIABox.Show(warningMessage, "Remove From Schedule?",
				MessageBoxButtons.YesNoCancel);

			switch (result)
			{
				case DialogResult.Yes:
					for (int i = 0; i < alreadyScheduled.Count; i++)
					{
						WorkOrder order = (WorkOrder)alreadyScheduled[i];
						// The run name is looked up again per order because removal works by name.
						string productionRunName = m_oDataAccess.GetReleasedProductionRunForLineItem(order.LineItemID);
						m_oDataAccess.RemoveWorkOrderFromProductionRunByName(order, productionRunName);
						// Unscheduling follows the removal so status matches the order's absence
						// from any run.
						m_oDataAccess.UpdateScheduledStatus(order, ScheduledStatus.NotScheduled);
					}
					bRet = true;
					break;
				case DialogResult.No:
					//don't remove, 
					bRet = true;
					break;
				case DialogResult.Cancel:
					bRet = false;
					break;
				default:
					break;
			}

			return bRet;
		}

		#endregion
	}
}
