/*
 * Lets the user build links between two scheduled items, each picked first by type and then by
 * name, and shows the links in a list view. Initialize stores the schedule ID, the existing links
 * and the data access object, then fills both type lists and lists the existing links. Picking a
 * type reloads the matching name list from data access. Add appends a row tagged with a new link,
 * and the LinkToReportLists property rebuilds its list from those tags, so removed rows drop out.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.View;
using TormeVex;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    public partial class ScheduleLinkToRelease : System.Windows.Forms.UserControl
    {
        private System.Windows.Forms.ColumnHeader chTypeSource;
        private System.Windows.Forms.ColumnHeader chTypeDestination;

        #region Class Methods

        public ScheduleLinkToRelease()
        {
            InitializeComponent();
        }

        #endregion
        /// <summary>
        /// Must run before any other use. The type change handlers call mIDataAccess and read
        /// mScheduleID, and LoadDataReportLists reads mLinkToReportLists, and all of these are set
        /// here.
        /// </summary>
        public void Initialize(MasterSchedule oMasterSchedule, BaseDataAccess oIDataAccess, User.clsUser oclsUser)
        {
            mScheduleID = oMasterSchedule.ScheduleID;
            mLinkToReportLists = oMasterSchedule.LinkToReportLists;
            mIDataAccess = oIDataAccess;
            mclsUser = oclsUser;
            LoadData();
            LoadDataReportLists();
        }
        /// <summary>
        /// Replaces all rows with one per stored link, in list order. Each row's tag holds the link
        /// object itself, which the duplicate check and the LinkToReportLists property read back.
        /// The columns follow the designer order: source name, destination name, source type,
        /// destination type, vice versa flag.
        /// </summary>
        void LoadDataReportLists()
        {
            listViewDetails.BeginUpdate();
            listViewDetails.Items.Clear();
            for (int i = 0; i < mLinkToReportLists.Count; i++)
            {
                LinkToReport oLinkToReport = mLinkToReportLists[i];
                ListViewItem lstItem = new ListViewItem();
                lstItem.Text = oLinkToReport.FromName;
                lstItem.SubItems.Add(oLinkToReport.ToName);
                lstItem.SubItems.Add(oLinkToReport.FromScheduleLinkType.ToString());
                lstItem.SubItems.Add(oLinkToReport.ToScheduleLinkType.ToString());
                lstItem.SubItems.Add(oLinkToReport.ViceVersa.ToString());
                lstItem.Tag = oLinkToReport;
                listViewDetails.Items.Add(lstItem);
            }
            listViewDetails.EndUpdate();
        }

        /// <summary>
        /// Both type lists hold the enum values themselves, in declaration order, rather than
        /// strings, so the change handlers can cast SelectedItem straight back to ScheduleLinkType.
        /// </summary>
        private void LoadData()
        {

            cbxSource.BeginUpdate();
            cbxSource.Items.Clear();
            foreach (ScheduleLinkType objScheduleLinkType in Enum.GetValues(typeof(ScheduleLinkType)))
            {
                cbxSource.Items.Add(objScheduleLinkType);
            }
            cbxSource.EndUpdate();
            cbxDestination.BeginUpdate();
            cbxDestination.Items.Clear();
            foreach (ScheduleLinkType objScheduleLinkType in Enum.GetValues(typeof(ScheduleLinkType)))
            {
                cbxDestination.Items.Add(objScheduleLinkType);
            }
            cbxDestination.EndUpdate();
        }

        /// <summary>
        /// Returns true when a row already links the same source item ID to the same destination
        /// item ID. Types and the vice versa flag are not compared, and an empty list view gives
        /// false.
        /// </summary>
        private bool CheckOnListView(int ToID, int FromID)
        {
            bool check = false;
            for (int i = 0; i < listViewDetails.Items.Count; i++)
            {
                LinkToReport oLinkToReport = (LinkToReport)(listViewDetails.Items[i].Tag);
                if (oLinkToReport.FromItemID == FromID && oLinkToReport.ToItemID == ToID)
                {
                    check = true;
                    break;
                }
            }
            return check;
        }

        /// <summary>
        /// Does nothing unless both name lists have a selection. Both name lists hold LinkToReport
        /// objects loaded the same way, so the destination values come from the From fields of the
        /// chosen destination item. The new link gets ID 0 and is added only if no row has the same
        /// ID pair. A link from 7 to 3 still counts as new after one from 3 to 7.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            if (cbxNameSource.SelectedItem != null && cbxNameDestination.SelectedItem != null)
            {
                LinkToReport mLinkToReport = new LinkToReport();
                mLinkToReport.ID = 0;
                mLinkToReport.ScheduleID = mScheduleID;
                mLinkToReport.FromScheduleLinkType = ((LinkToReport)cbxNameSource.SelectedItem).FromScheduleLinkType;
                mLinkToReport.FromItemID = ((LinkToReport)cbxNameSource.SelectedItem).FromItemID;
                mLinkToReport.FromName = ((LinkToReport)cbxNameSource.SelectedItem).FromName;
                mLinkToReport.ToScheduleLinkType = ((LinkToReport)cbxNameDestination.SelectedItem).FromScheduleLinkType;
                mLinkToReport.ToItemID = ((LinkToReport)cbxNameDestination.SelectedItem).FromItemID;
                mLinkToReport.ToName = ((LinkToReport)cbxNameDestination.SelectedItem).FromName;
                mLinkToReport.ViceVersa = chxVice.Checked;
                if (!this.CheckOnListView(mLinkToReport.ToItemID, mLinkToReport.FromItemID))
                {
                    ListViewItem lstItem = new ListViewItem();
                    lstItem.Text = mLinkToReport.FromName;
                    lstItem.SubItems.Add(mLinkToReport.ToName);
                    lstItem.SubItems.Add(mLinkToReport.FromScheduleLinkType.ToString());
                    lstItem.SubItems.Add(mLinkToReport.ToScheduleLinkType.ToString());
                    lstItem.SubItems.Add(mLinkToReport.ViceVersa.ToString());
                    lstItem.Tag = mLinkToReport;
                    listViewDetails.Items.Add(lstItem);
                }
            }
        }

        /// <summary>
        /// Removes a row only when exactly one is selected. MultiSelect is off, so with no
        /// selection nothing happens.
        /// </summary>
        private void btnRemove_Click(object sender, EventArgs e)
        {
            if (listViewDetails.SelectedIndices.Count == 1)
            {
                listViewDetails.Items.RemoveAt(listViewDetails.SelectedIndices[0]);
            }
        }

        /// <summary>
        /// Refills the source name list with the links loaded for this schedule and the chosen
        /// type. DisplayMember makes each entry show its FromName, and clearing the items drops the
        /// previous name selection.
        /// </summary>
        private void cbxSource_SelectedIndexChanged(object sender, EventArgs e)
        {
            List<LinkToReport> mLinkToReportLists = mIDataAccess.LoadAllLinkToReport(mScheduleID, (ScheduleLinkType)cbxSource.SelectedItem);
            cbxNameSource.BeginUpdate();
            cbxNameSource.Items.Clear();
            cbxNameSource.DisplayMember = "FromName";
            foreach (LinkToReport oLinkToReport in mLinkToReportLists)
            {
                cbxNameSource.Items.Add(oLinkToReport);
            }
            cbxNameSource.EndUpdate();
        }

        /// <summary>
        /// Works like the source handler, but fills the destination name list.
        /// </summary>
        private void cbxDestination_SelectedIndexChanged(object sender, EventArgs e)
        {
            List<LinkToReport> mLinkToReportLists = mIDataAccess.LoadAllLinkToReport(mScheduleID, (ScheduleLinkType)cbxDestination.SelectedItem);
            cbxNameDestination.BeginUpdate();
            cbxNameDestination.Items.Clear();
            cbxNameDestination.DisplayMember = "FromName";
            foreach (LinkToReport oLinkToReport in mLinkToReportLists)
            {
                cbxNameDestination.Items.Add(oLinkToReport);
            }
            cbxNameDestination.EndUpdate();
        }              
    }
}
