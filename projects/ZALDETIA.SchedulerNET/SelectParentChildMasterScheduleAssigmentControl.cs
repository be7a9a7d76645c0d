/*
 * A checkbox list of child master schedules. The caller fills it through Initialize and reads the
 * checked ones back through SelectedChildSchedules. Initialize puts each candidate in a row, keeps
 * the schedule object in the row's Tag, and checks rows whose ScheduleID is among those already
 * selected. Clicking a column header flips or resets the order kept in m_iColumn and m_eSortOrder,
 * then installs a fresh comparer built with that column's type from m_oTypes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    public class SelectParentChildMasterScheduleAssigmentControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// This is the column last sorted on. It starts at 0, so the first click on Name sorts it
        /// descending.
        /// </summary>
        private int m_iColumn;
        private System.Windows.Forms.SortOrder m_eSortOrder;
        /// <summary>
        /// Holds one type per list column, indexed by the clicked column number and handed to the
        /// comparer. Both columns hold text.
        /// </summary>
        private System.Type[] m_oTypes;

        private System.Windows.Forms.ListView listViewChildSchedules;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader5;
        private System.ComponentModel.Container components = null;

        public SelectParentChildMasterScheduleAssigmentControl()
        {
            this.InitializeComponent();

            m_iColumn = 0;
            m_eSortOrder = SortOrder.Ascending;

            m_oTypes = new Type[2];
            m_oTypes[0] = typeof(string);
            m_oTypes[1] = typeof(string);

            this.listViewChildSchedules.ColumnClick += new ColumnClickEventHandler(listView1_ColumnClick);
        }

        public List<MasterSchedule> SelectedChildSchedules
        {
            get { return GetSelectedChildSchedules(); }
        }

        /// <summary>
        /// The list is cleared before rows are added, so calling this again shows only the latest
        /// AllChildSchedules. Both lists are enumerated, so both must be non-null.
        /// </summary>
        public void Initialize(List<MasterSchedule> AllChildSchedules, List<MasterSchedule> SelectedChildSchedules)
        {
            ListViewItem item;

            // Rows are matched by ScheduleID, not by object. A selected schedule that is a
            // different instance with the same ID still gets its row checked.
            List<int> SelectedChildIDs = new List<int>();
            foreach (MasterSchedule child in SelectedChildSchedules)
                SelectedChildIDs.Add(child.ScheduleID);


            this.listViewChildSchedules.BeginUpdate();
            this.listViewChildSchedules.Items.Clear();

            foreach (MasterSchedule child in AllChildSchedules)
            {
                item = new ListViewItem(new string[]
                    {
                        child.Name,
                        child.ScheduleType.ToString()
                    });
                // GetSelectedChildSchedules casts this Tag back and returns it.
                item.Tag = child;
                if (SelectedChildIDs.Contains(child.ScheduleID))
                    item.Checked = true;

                this.listViewChildSchedules.Items.Add(item);
            }

            this.listViewChildSchedules.EndUpdate();
        }

        public bool ValidInput
        {
            get
            {
                bool valid = true;

                for (int i = 0; i < this.listViewChildSchedules.Items.Count; i++)
                {
                    ListViewItem item;
                    MasterSchedule schedule;
                    item = this.listViewChildSchedules.Items[i];
                    if(item.Checked)
                    {
                        schedule = (MasterSchedule)item.Tag;
                    }
                }

                return valid;
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.listViewChildSchedules = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // listViewChildSchedules
            // 
            this.listViewChildSchedules.CheckBoxes = true;
            this.listViewChildSchedules.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader5});
            this.listViewChildSchedules.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewChildSchedules.FullRowSelect = true;
            this.listViewChildSchedules.Name = "listViewChildSchedules";
            this.listViewChildSchedules.Size = new System.Drawing.Size(488, 272);
            this.listViewChildSchedules.TabIndex = 3;
            this.listViewChildSchedules.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Name";
            this.columnHeader1.Width = 200;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Description";
            this.columnHeader5.Width = 250;
            // 
            // SelectParentChildMasterScheduleAssigmentControl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.listViewChildSchedules});
            this.Name = "SelectParentChildMasterScheduleAssigmentControl";
            this.Size = new System.Drawing.Size(488, 272);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Builds a new list from the Tags of checked rows, in the list's current item order. If no
        /// row is checked, the list is empty.
        /// </summary>
        private List<MasterSchedule> GetSelectedChildSchedules()
        {
            List<MasterSchedule> SelectedChildIDs = new List<MasterSchedule>();
            foreach (ListViewItem item in this.listViewChildSchedules.Items)
            {
                if (item.Checked)
                    SelectedChildIDs.Add((MasterSchedule)item.Tag);
            }

            return SelectedChildIDs;
        }

        /// <summary>
        /// Clicking the same column again toggles between ascending and descending, and a different
        /// column starts ascending. Example: after Name is sorted descending, clicking Description
        /// sets m_iColumn to 1 and sorts ascending.
        /// </summary>
        private void listView1_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            Type type = m_oTypes[e.Column];

            if (e.Column != m_iColumn)
            {
                m_iColumn = e.Column;
                m_eSortOrder = SortOrder.Ascending;
            }
            else if (m_eSortOrder == SortOrder.Ascending)
                m_eSortOrder = SortOrder.Descending;
            else
                m_eSortOrder = SortOrder.Ascending;

            // Assigning ListViewItemSorter makes the ListView sort its items with the new
            // comparer.
            listViewChildSchedules.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, type);
            return;
        }
    }
}
