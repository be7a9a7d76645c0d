/*
 * Supplies small helper types for grid editing: cell coordinates, a set of edited cells, operation
 * results that carry success, a message and those cells, row tag data, and control and grid
 * extension methods. Grid cells are marked invalid by setting their back color to one shared
 * highlight color, and that same color comparison is how a highlight is detected. Clearing a
 * highlight restores a color chosen from the row's type. IsDirty decides whether proposed text
 * differs from the value a cell holds.
 */
using TormeVex;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor
{
    internal class DirtyCell
    {
        #region Public Properties

        public int RowIndex { get; private set; }
        public int ColIndex { get; private set; }

        #endregion Public Properties

        #region Public Constructors

        public DirtyCell(int rowIndex, int colIndex)
        {
            this.RowIndex = rowIndex;
            this.ColIndex = colIndex;
        }

        #endregion Public Constructors
    }

    internal class DirtyCellCollection
    {
        #region Public Properties

        public List<DirtyCell> Cells { get; private set; }

        #endregion Public Properties

        #region Public Constructors

        public DirtyCellCollection()
        {
            Cells = new List<DirtyCell>();
        }

        #endregion Public Constructors

        #region Public Methods

        public void Add(DirtyCell data)
        {
            // Repeated row and column pairs are dropped silently, so each coordinate is stored
            // once; the check scans the whole list, so each add costs time linear in the number of
            // stored cells.
            if (Cells.Any(obj => obj.ColIndex == data.ColIndex && obj.RowIndex == data.RowIndex))
                return;

            Cells.Add(data);
        }

        #endregion Public Methods
    }

    internal class EditOperationResult : BaseOperationResult
    {
        #region Public Properties

        public DirtyCellCollection DirtyCellCollection { get; set; }

        #endregion Public Properties

        #region Public Constructors

        public EditOperationResult()
        {
            DirtyCellCollection = new DirtyCellCollection();
        }

        #endregion Public Constructors
    }

    internal class BaseOperationResult : IOperationResult
    {
        #region Public Properties

        public bool Success { get; set; }
        public string Message { get; set; }

        #endregion Public Properties

        #region Public Constructors

        public BaseOperationResult()
        {
        }

        #endregion Public Constructors
    }

    internal class TagData
    {
        public int Id { get; set; }
        public InTreeTypes Type { get; set; }
    }

    internal static class ControlExtensions
    {

        public static void InvokeIfRequired(this Control control, MethodInvoker action)
        {
            // A disposed control makes the call return without running the action at all.
            if (control.IsDisposed) return;

            // Control.Invoke blocks the calling thread until the UI thread has run the action.
            if (control.InvokeRequired)
                control.Invoke(action);
            else
                action.Invoke();
        }
    }

    internal static class GridExtensions
    {
        /// <summary>
        /// Highlight state is kept only as this back color, so IsHighlighted reports true for any
        /// cell whose color equals it, whoever set it.
        /// </summary>
        private static readonly Color HighlightColor = iGridHelper.InvalidCellBackColor;

        public static bool IsHighlighted(this iGCell cell)
        {
            return cell.BackColor == HighlightColor;
        }

        public static void SetHighlight(this iGCell cell, bool highlight, InTreeTypes rowType)
        {
            if (highlight)
            {
                cell.BackColor = HighlightColor;
            }
            else
            {
                switch (rowType)
                {
                    case InTreeTypes.FIDIGIV:
                        cell.BackColor = Color.Khaki;
                        break;
                    case InTreeTypes.FIDIGROW:
                        // The row's Tag must be a TagData here; an Id of zero or more gives white,
                        // a negative Id gives light blue.
                        if (((TagData)cell.Row.Tag).Id >= 0)
                        {
                            cell.BackColor = Color.White;
                        }
                        else
                        {
                            cell.BackColor = Color.LightBlue;
                        }
                        break;
                    default:
                        cell.BackColor = Color.White;
                        break;
                }
            }
        }

        /// <summary>
        /// Comparison is ordinal and case-sensitive on the value's text: null value with "" is
        /// clean, null with "a" is dirty, value 5 with "5" is clean, value 5 with "" is dirty.
        /// </summary>
        public static bool IsDirty(this iGCell cell, string newText)
        {
            if (cell.Value == null && !string.IsNullOrEmpty(newText))
                return true;

            if (cell.Value != null && newText != cell.Value.ToString())
                return true;

            return false;
        }
    }
}
