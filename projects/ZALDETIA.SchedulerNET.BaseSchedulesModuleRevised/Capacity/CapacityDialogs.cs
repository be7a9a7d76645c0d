using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    // Written from their callers, the capacity screen (MainCapacityControl). They share the tracking dialogs'
    // OK/Cancel base (ZALDETIA.SchedulerNET's TrackingDialog).

    /// <summary>The screen's view list hands the newly chosen view on.</summary>
    public delegate void ChangeViewEventHandler(IView view);
    public delegate void RefreshTabStripPanelDelegate(bool CreateDummy, int PageNumber, IView iView);
    public delegate void RefreshTabStripPanelProgressBarDelegate(string Value);

    /// <summary>A date (plan ship, completion or load date) for the selected items, with communication notes where ship date
    /// changes are communicated.</summary>
    public class FormChangeCompletion : TrackingDialog
    {
        public const string NewPlanShipDate = "Change Plan Ship Date";
        public const string NewPlanShipDateLabel = "New Plan Ship Date:";
        public const string NewPlanCompletionDate = "Change Plan Completion Date";
        public const string NewPlanCompletionDateLabel = "New Plan Completion Date:";

        private readonly Label lblDate = new Label { Dock = DockStyle.Top, Name = "lblDate" };
        private readonly DateTimePicker dtDate = new DateTimePicker { Dock = DockStyle.Top, Name = "dtDate" };
        private readonly TextBox txtNotes = new TextBox { Multiline = true, Dock = DockStyle.Fill, Name = "txtNotes" };

        /// <summary>Date as handed in (MinValue: the picker's own default); notes are asked for when ShowCommunicationNotes.</summary>
        public FormChangeCompletion(Icon Icon, DateTime SelectedDate, bool ShowHolidays, bool ShowCommunicationNotes, BaseDataAccess DataAccess, SchedulerConfiguration Config)
            : base("", new Panel())
        {
            this.Icon = Icon;
            Controls[0].Controls.Add(txtNotes);
            Controls[0].Controls.Add(dtDate);
            Controls[0].Controls.Add(lblDate);
            if (SelectedDate != DateTime.MinValue)
                dtDate.Value = SelectedDate;
            txtNotes.Visible = ShowCommunicationNotes;
        }

        public FormChangeCompletion(Icon Icon, DateTime SelectedDate, BaseDataAccess DataAccess, SchedulerConfiguration Config, clsApplicationObject AppObject,
            List<int> WorkOrderIDs, bool ShowHolidays, ZALDETIA.SchedulerNET.MasterSchedule Schedule, bool DisableShowHoliday)
            : this(Icon, SelectedDate, ShowHolidays && !DisableShowHoliday, false, DataAccess, Config)
        {
            AppOpbject = AppObject;
            WorkOrderIdList = WorkOrderIDs;
            // Opened with the items' work orders, the dialog writes their new completion date on OK: both screens only refresh after it.
            btnOK.Click += (s, e) =>
            {
                TormeVex.Scheduling.WorkOrderList workOrders = new TormeVex.Scheduling.WorkOrderList();
                foreach (int id in WorkOrderIdList)
                    workOrders.Add(new TormeVex.Scheduling.WorkOrder { WorkOrderID = id });
                DataAccess.SetCompletionDate(workOrders, SelectedDate);
            };
        }

        public void SetText(string Caption, string Label)
        {
            Text = Caption;
            lblDate.Text = Label;
        }

        public DateTime SelectedDate { get { return dtDate.Value; } }
        public string CommunicationNotes { get { return txtNotes.Text; } }
        public List<int> WorkOrderIdList { get; set; }
        public bool UpdatePlannedShipDateOnClick { get; set; }
        public clsApplicationObject AppOpbject { get; set; }
        /// <summary>The given code shows no check of the production sequence for this dialog: none is made, so none is reported.</summary>
        public bool HasProductionSequenceErrors { get; private set; }
        /// <summary>The reason code for the change (0: none; no given file shows the dialog's reason list).</summary>
        public int SelectedReasonCodeID { get; set; }
    }

    /// <summary>The purchased parts of the selected items, read only.</summary>
    public class FormViewPurchasedParts : TrackingDialog
    {
        public FormViewPurchasedParts(DataTable PurchasedParts)
            : base("Purchased Parts", new DataGridView { DataSource = PurchasedParts, ReadOnly = true, AllowUserToAddRows = false, Name = "dgvParts" })
        {
            Size = new Size(700, 400);
        }
    }

    /// <summary>The hold comment.</summary>
    public class FormComment : TrackingDialog
    {
        public FormComment(string Comment)
            : base("Comment", new TextBox { Multiline = true, Text = Comment, Name = "txtComment" })
        {
        }

        public string Comment { get { return Controls[0].Text; } }
    }
}
