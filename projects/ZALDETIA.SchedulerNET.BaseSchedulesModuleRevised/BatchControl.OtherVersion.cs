/*
 * Shows a batch list and a machines view for the batches picked in a header panel, keeps the
 * splitter position in a tab preference, and turns the checked batches into report data.
 * Initialize must run before the other calls, because it stores the data access and configuration
 * that the child controls and every later query use. Reporting starts in OnDisplayReports: it
 * takes a snapshot of the selected items, opens a report chooser and subscribes GetPathFile to the
 * reporting logic. When the reporting logic asks for a data file, GetPathFile calls
 * GetDataSourceFilePathFromView, which finds a view, loads items for the checked batches and
 * writes them to a uniquely named XML file next to the executing assembly.
 */
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.Preference;
using ZALDETIA.View;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
	public partial class BatchControl : UserControl
	{
		/// <summary>
		/// Reading builds a new preference from the current splitter. Writing applies the stored
		/// width to the splitter. Because of this, an object assigned through set is not the one
		/// that get returns later.
		/// </summary>
		public ZALDETIA.SchedulerNET.Preference.TabPreference TabPreference
		{
			get
			{
				this.GetTabPreferences();
				return this.m_TabPreference;
			}
			set
			{
				this.m_TabPreference = value;
				this.SetTabPreferences();
			}
		}

		private void SetTabPreferences()
		{
			try
			{
				// A null preference or a width of zero or less leaves the splitter where it is.
				// Any exception, such as a distance the container rejects, is swallowed.
				if (this.m_TabPreference != null && this.m_TabPreference.Size1.Width > 0)
				{
					this.splitContainer1.SplitterDistance = this.m_TabPreference.Size1.Width;
				}
			}
			catch
			{
			}
		}

		private void GetTabPreferences()
		{
			try
			{
				this.m_TabPreference = new ZALDETIA.SchedulerNET.Preference.TabPreference();
				this.m_TabPreference.CurrentTab = CurrentTab.tabBatched;
				// Only the width carries data. The height is fixed at 1, and SetTabPreferences
				// never reads it.
				this.m_TabPreference.Size1 = new System.Drawing.Size(this.splitContainer1.SplitterDistance, 1);
			}
			catch
			{
			}
		}

		public event DisplayReportsEventHandler DisplayReports;

		public event RunMachinesEventHandler RunMachinesEvent;

		public BatchControl()
		{
			this.InitializeComponent();
			// GetViewPreference and CreateDefaultList both read this view type.
			this.m_eCurrentViewType = ViewTypes.WorkOrder;
		}

		public void Initialize(BaseDataAccess oDataAccess, SchedulerConfiguration oConfig)
		{
			this.m_oDataAccess = oDataAccess;
			this.m_oConfig = oConfig;
			// The data access and configuration are assigned first, because the child controls are
			// initialized with them.
			this.IntializeControls();
		}

		public void RefreshControl()
		{
			this.DoSearch();
		}

		private ZALDETIA.View.IView GetViewPreference()
		{
			int scheduleId = 0;
			if (this.m_oCurrentSchedule != null)
			{
				scheduleId = this.m_oCurrentSchedule.ScheduleID;
			}
			// With no current schedule, schedule ID 0 is passed.
			return this.m_oDataAccess.GetViewPreferenceForBatches(this.m_eCurrentViewType, scheduleId, null);
		}

		private void IntializeControls()
		{
			this.batchListView.Initialize(this.m_oDataAccess, this.m_oConfig);
			this.batchListView.MachinesTabActivated += new BaseBatchListViewControl.MachinesTabActivatedHandler(this.OnMachinesTabActivated);
			this.batchListView.BatchListTabActivated += new BaseBatchListViewControl.BatchListTabActivatedHandler(this.OnBatchListTabActivated);
			this.batchListView.EditPaperword += new EditPaperwordEventHandler(this.OnEditPaperwork);
			this.batchListView.CompletePaperwork += new CompletePaperworkEventHandler(this.OnCompletePaperwork);
			this.batchListView.AddPaperwork += new AddPaperworkEventHandler(this.OnAddPaperwork);
			this.batchListView.DisplayReports += new DisplayReportsEventHandler(this.OnDisplayReports);
			this.m_BatchListHeaderPanel.Initialize(this.m_oDataAccess);
			this.batchListView.BatchList = this.m_BatchListHeaderPanel.CurrentBatchList;
			this.batchListViewMachines.Initialize(this.m_oDataAccess, this.m_oConfig);
			this.batchListViewMachines.BatchList = this.m_BatchListHeaderPanel.CurrentBatchList;
		}

		public void CreateDefaultList()
		{
			// The assembly default is created when IdentifyScheduleColumn returns true for the
			// current view type. Otherwise the work order default is created.
			if (this.m_oDataAccess.IdentifyScheduleColumn(this.m_eCurrentViewType))
			{
				this.m_oDataAccess.CreateDefaultViewAssembly(this.m_oConfig);
			}
			else
			{
				this.m_oDataAccess.CreateDefaultViewWorkOrder(this.m_oConfig);
			}
		}

		private void OnDisplayReports()
		{
			// GetCheckedBatchList later reads this snapshot while the chooser is open. The
			// snapshot must therefore be taken before the chooser is shown.
			this.isv_BatchListView.Value = this.batchListView.GetSelectedItems();
			bool flag = false;
			for (int i = 0; i < this.isv_BatchListView.Value.Count; i++)
			{
				if (this.isv_BatchListView.Value[i].SelectedItem)
				{
					flag = true;
					break;
				}
			}
			// If nothing is selected, a warning is shown and no chooser opens.
			if (!flag)
			{
				TormeVex.ZALDETIABox.Show("Please select at least one batch!", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
				return;
			}
			System.Collections.ArrayList arrayList = new System.Collections.ArrayList();
			System.Collections.Generic.List<SchedulerActiveReportTypes> list = new System.Collections.Generic.List<SchedulerActiveReportTypes>();
			list.Add(SchedulerActiveReportTypes.BatchList);
			// Only BatchList reports are requested. Schedule ID 0 is used when there is no current
			// schedule.
			arrayList = this.m_oDataAccess.GetScheduleReportsForMasterSchedule((this.m_oCurrentSchedule != null) ? this.m_oCurrentSchedule.ScheduleID : 0, list);
			ViewReportingLogic viewReportingLogic = new ViewReportingLogic(this.m_oDataAccess, this.m_oConfig, this.m_clsAppObject);
			viewReportingLogic.IsPrintedFromSchedules = true;
			viewReportingLogic.ViewReportingLogicGetPathFile += new OnViewReportingLogicGetPathFile(this.GetPathFile);
			using (ReportChooser reportChooser = new ReportChooser(arrayList))
			{
				reportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(viewReportingLogic.PrintReportsWithoutCreatingData);
				reportChooser.ViewReportObject += new ReportChooser.OnViewReportHandlerObject(viewReportingLogic.ViewReportWithoutCreatingData);
				reportChooser.ShowDialog(this);
			}
			// This runs after the chooser has been disposed, when no more print or view requests
			// can arrive.
			viewReportingLogic.DeleteDataSourceFiles();
		}

		private System.Collections.Generic.List<ZALDETIA.View.IViewTag> GetCheckedBatchList()
		{
			System.Collections.Generic.List<ZALDETIA.View.IViewTag> list = new System.Collections.Generic.List<ZALDETIA.View.IViewTag>();
			BatchListItemSimpleViewCollection value = this.isv_BatchListView.Value;
			if (value != null && value.Count > 0)
			{
				using (Collection<ZALDETIA.View.IViewItem>.Enumerator enumerator = value.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						ZALDETIA.View.IViewItem current = enumerator.Current;
						// A selected item with a null Tag is skipped.
						if (current.SelectedItem && current.Tag != null)
						{
							list.Add(current.Tag);
						}
					}
				}
			}
			return list;
		}

		private string GetDataFromView(TormeVex.IActiveReport report)
		{
			ZALDETIA.View.IView oIView = null;
			// A null report falls back to the Paperwork type. A non-null report must be a
			// SchedulerActiveReport, otherwise the cast throws InvalidCastException.
			return this.GetDataSourceFilePathFromView((SchedulerActiveReportTypes)((report != null) ? ((int)((SchedulerActiveReport)report).ReportType) : (int)SchedulerActiveReportTypes.Paperwork), report, oIView);
		}

		private string GetDataSourceFilePathFromView(SchedulerActiveReportTypes Type, TormeVex.IActiveReport rpt, IView oIView)
		{
			// A null report gives view ID 0 for the lookup below.
			int viewID = (rpt == null) ? 0 : rpt.ViewID;
			string text = "";
			System.Collections.Generic.List<ZALDETIA.View.IViewTag> checkedBatchList = this.GetCheckedBatchList();
			try
			{
				IView view;
				if (oIView == null)
				{
					view = this.m_oDataAccess.GetViewByID(viewID);
					if (view == null)
					{
						// If no view exists for the report's view ID, the current schedule's
						// default view is used instead.
						view = this.m_oDataAccess.GetViewByID(this.m_oCurrentSchedule.DefaultViewID);
					}
				}
				else
				{
					view = oIView;
					// A supplied view of type AssembliesWithCutList makes the method load cut-list
					// items, whatever Type was passed.
					if (view.ViewType == ViewTypes.AssembliesWithCutList)
					{
						Type = SchedulerActiveReportTypes.AssemblyCutList;
					}
				}
				text = System.Reflection.Assembly.GetExecutingAssembly().Location;
				// For example, an assembly at C:\App\Module.dll gives a path of C:\App\ followed
				// by a new GUID and ".xml".
				text = text.Substring(0, text.LastIndexOf("\\")) + "\\" + System.Guid.NewGuid().ToString() + ".xml";
				System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
				foreach (ZALDETIA.View.IViewTag current in checkedBatchList)
				{
					list.Add(current.SequenceID);
				}
				int sessionID = this.m_oDataAccess.PopulateViewFilterIDs(list);
				if (Type == SchedulerActiveReportTypes.AssemblyCutList)
				{
					// Both loaders fill view.ViewItems, and the next step checks that collection.
					this.m_oDataAccess.GetAssemblySequenceCutListViewItemsFromBatch(view, list, "", false);
				}
				else
				{
					this.m_oDataAccess.GetAssemblySequenceViewItemsFromBatch(view, list, "", false);
				}
				string text2 = "";
				// A view with no items leaves text2 empty, so the method returns an empty string
				// and writes no file.
				if (view.ViewItems.Count > 0)
				{
					text2 = view.GenerateReportXml(null, this.m_oConfig.ViewTagUseColumnName);
				}
				if (System.IO.File.Exists(text))
				{
					System.IO.File.Delete(text);
				}
				if (text2.Length > 0)
				{
					ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.SchedulerActiveReport schedulerActiveReport = rpt as ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.SchedulerActiveReport;
					// Data source details are added only when the report is a
					// SchedulerActiveReport with GenerateDataSourceOnly set.
					if (schedulerActiveReport != null && schedulerActiveReport.GenerateDataSourceOnly)
					{
						ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.ReportingHelper.AddDataSourceInfo(ref text2, schedulerActiveReport, this.m_clsAppObject.User, this.m_oDataAccess);
					}
					using (System.IO.StreamWriter streamWriter = System.IO.File.CreateText(text))
					{
						streamWriter.Write(text2);
						streamWriter.Flush();
						streamWriter.Close();
					}
				}
				else
				{
					text = "";
				}
			}
			catch (System.Exception e)
			{
				// Any failure shows an error dialog and returns an empty string. Callers therefore
				// get "" both on an error and when there is no data.
				ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(e);
				errorHandler.ShowDialog();
				errorHandler.Dispose();
				text = "";
			}
			return text;
		}

		private string GetPathFile(int Type, TormeVex.IActiveReport oIActiveReport)
		{
			// Adapts the reporting logic's callback to this class: the integer is cast to the
			// report type enum, and no view is passed, so the view is looked up from the report's
			// view ID.
			return this.GetDataSourceFilePathFromView((SchedulerActiveReportTypes)Type, oIActiveReport, null);
		}
	}
}
