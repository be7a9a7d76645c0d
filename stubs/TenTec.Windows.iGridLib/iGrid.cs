// Stand-in for 10Tec iGrid's grid control (a third-party WinForms grid that no registry serves):
// a WinForms DataGridView inside a control, with only the members that the tree's callers use.
// Cells are read and written by column key; a user's commit of a cell raises AfterCommitEdit.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid : Control, ISupportInitialize
    {
        private readonly DataGridView m_oGrid;

        /// <summary>Set while code, not the user, writes a cell, so no AfterCommitEdit is raised.</summary>
        private bool m_bSettingValue;

        private bool m_bHighlightSelCells = true;
        private iGAutoWidthColMode m_eAutoWidthColMode;
        private iGRowResizeMode m_eRowResizeMode;

        public iGrid()
        {
            m_oGrid = new DataGridView();
            m_oGrid.Dock = DockStyle.Fill;
            m_oGrid.AllowUserToAddRows = false;
            m_oGrid.AllowUserToDeleteRows = false;
            m_oGrid.RowHeadersVisible = false;
            m_oGrid.CurrentCellDirtyStateChanged += OnCurrentCellDirtyStateChanged;
            m_oGrid.CellValueChanged += OnCellValueChanged;
            Controls.Add(m_oGrid);

            Cols = new iGColCollection(this);
            Rows = new iGRowCollection(this);
            SelectedRows = new iGSelectedRowsCollection(this);
            DefaultCol = new iGColPattern { CellStyle = new iGCellStyle(false) };
        }

        public event iGAfterCommitEditEventHandler AfterCommitEdit;

        internal DataGridView Grid
        {
            get { return m_oGrid; }
        }

        public iGColCollection Cols { get; private set; }

        public iGRowCollection Rows { get; private set; }

        public iGSelectedRowsCollection SelectedRows { get; private set; }

        /// <summary>The pattern whose styles a column takes where its own pattern sets none.</summary>
        public iGColPattern DefaultCol { get; private set; }

        public iGAutoWidthColMode AutoWidthColMode
        {
            get { return m_eAutoWidthColMode; }
            set
            {
                m_eAutoWidthColMode = value;
                ApplyAutoWidth();
            }
        }

        /// <summary>When false, selected cells keep their normal colours.</summary>
        public bool HighlightSelCells
        {
            get { return m_bHighlightSelCells; }
            set
            {
                m_bHighlightSelCells = value;
                DataGridViewCellStyle style = m_oGrid.DefaultCellStyle;
                style.SelectionBackColor = value ? SystemColors.Highlight : style.BackColor;
                style.SelectionForeColor = value ? SystemColors.HighlightText : style.ForeColor;
            }
        }

        /// <summary>When true, a click selects the whole row.</summary>
        public bool RowMode
        {
            get { return m_oGrid.SelectionMode == DataGridViewSelectionMode.FullRowSelect; }
            set { m_oGrid.SelectionMode = value ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.CellSelect; }
        }

        public iGRowResizeMode RowResizeMode
        {
            get { return m_eRowResizeMode; }
            set
            {
                m_eRowResizeMode = value;
                m_oGrid.AllowUserToResizeRows = value != iGRowResizeMode.None;
            }
        }

        /// <summary>When true, the first click on a cell starts its edit.</summary>
        public bool SingleClickEdit
        {
            get { return m_oGrid.EditMode == DataGridViewEditMode.EditOnEnter; }
            set { m_oGrid.EditMode = value ? DataGridViewEditMode.EditOnEnter : DataGridViewEditMode.EditOnKeystrokeOrF2; }
        }

        void ISupportInitialize.BeginInit()
        {
            ((ISupportInitialize)m_oGrid).BeginInit();
        }

        void ISupportInitialize.EndInit()
        {
            ((ISupportInitialize)m_oGrid).EndInit();
        }

        internal void SetCellValue(DataGridViewCell cell, object value)
        {
            m_bSettingValue = true;
            try
            {
                cell.Value = value;
            }
            finally
            {
                m_bSettingValue = false;
            }
        }

        internal void ApplyAutoWidth()
        {
            for (int i = 0; i < m_oGrid.Columns.Count; i++)
            {
                bool bFill = m_eAutoWidthColMode == iGAutoWidthColMode.LastCol && i == m_oGrid.Columns.Count - 1;
                m_oGrid.Columns[i].AutoSizeMode = bFill ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.NotSet;
            }
        }

        private void OnCurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A check box commits as soon as it is clicked.
            if (m_oGrid.IsCurrentCellDirty && m_oGrid.CurrentCell is DataGridViewCheckBoxCell)
            {
                m_oGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        private void OnCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!m_bSettingValue && e.RowIndex >= 0 && AfterCommitEdit != null)
            {
                AfterCommitEdit(this, new iGAfterCommitEditEventArgs(e.RowIndex, e.ColumnIndex));
            }
        }
    }
}
