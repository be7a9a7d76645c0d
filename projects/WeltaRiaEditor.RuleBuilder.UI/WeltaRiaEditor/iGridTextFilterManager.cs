using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor
{
    /// <summary>
    /// This class handles filtering of the grid based on text entered into the provided ToolStripTextBox.
    /// 
    /// The reason that a class is needed to handle this instead of just registering for the TextChanged
    /// event on your ToolStripTextBox is that when filtering a large grid doing it immediately on every
    /// keypress does not perform well.  It's better to gather up groups of keypress changes before doing
    /// the filtering.  This class handles that using a background worker.
    /// </summary>
    public class iGridTextFilterManager : IDisposable
    {
        private class FilterWorkerResult
        {
            public string FilterText;
            public List<bool> VisiblePerRowIndex;
        }

        public event EventHandler IsFilteringChanged;
        BackgroundWorker _filterWorker;

        public iGridTextFilterManager(iGrid grid, ToolStripTextBox filterTextBox)
        {
            this.Grid = grid;
            this.FilterTextBox = filterTextBox;

            ColumnIndexesToSearch = null;
            this.FilterTextBox.TextChanged += FilterTextBox_TextChanged;
        }

        public iGrid Grid { get; private set; }
        public ToolStripTextBox FilterTextBox { get; private set; }
        public IReadOnlyList<int> ColumnIndexesToSearch { get; private set; }
        public bool IsFiltering { get; private set; }

        /// <summary>
        /// Call this to force setting of row visibility immediately (like if the filter textbox didn't even change)
        /// but you want to have the visibility updated based on the filter.
        /// 
        /// This can not be called if IsFiltering is true.
        /// </summary>
        public void ReapplyFilterNow()
        {
            if (this.IsFiltering)
            {
                throw new InvalidOperationException("Cannot call this while IsFiltering is true");
            }

            List<bool> visiblePerRowIndex;
            DetermineRowVisibility(null, this.FilterTextBox.Text, out visiblePerRowIndex);

            UpdateRowVisibility(visiblePerRowIndex);
        }

        /// <summary>
        /// Sets the grid columns to search when filtering.
        /// This can not be called if IsFiltering is true.
        /// </summary>
        public void SetColumnsToSearch(int minColumnIndexToSearch, int maxColumnIndexToSearch)
        {
            var intList = new List<int>();
            for (int x = minColumnIndexToSearch; x <= maxColumnIndexToSearch; x++)
            {
                intList.Add(x);
            }
            SetColumnsToSearch(intList);
        }

        /// <summary>
        /// Sets the grid columns to search when filtering.
        /// This can not be called if IsFiltering is true.
        /// </summary>
        public void SetColumnsToSearch(List<int> columnIndexesToSearch)
        {
            if (this.IsFiltering == true)
            {
                throw new InvalidOperationException("Cannot call this while IsFiltering is true");
            }
            // The list is stored without copying, so later changes to it by the caller affect
            // searching.
            this.ColumnIndexesToSearch = columnIndexesToSearch;
        }

        private void FilterTextBox_TextChanged(object sender, EventArgs e)
        {
            // With no columns or no rows nothing is started, so IsFiltering stays false and
            // IsFilteringChanged does not fire.
            if (this.Grid.Cols.Count == 0 || this.Grid.Rows.Count == 0)
            {
                return;
            }

            // While a run is in flight, a text change only requests cancellation; the completed
            // handler then compares the result's text with the box and starts a fresh run, so
            // bursts of keypresses collapse into few passes.
            if (this.IsFiltering == true)
            {
                if (_filterWorker.IsBusy)
                {
                    _filterWorker.CancelAsync();
                }
                return;
            }

            // Set before starting the worker so a second TextChanged arriving first takes the
            // cancel path instead of starting a parallel run.
            this.IsFiltering = true;
            this.IsFilteringChanged?.Invoke(this, null);

            if (_filterWorker == null)
            {
                _filterWorker = new BackgroundWorker();
                _filterWorker.WorkerSupportsCancellation = true;
                _filterWorker.WorkerReportsProgress = false;
                _filterWorker.DoWork += _filterWorker_DoWork;
                _filterWorker.RunWorkerCompleted += _filterWorker_RunWorkerCompleted;
            }

            if (_filterWorker.IsBusy == false)
            {
                _filterWorker.RunWorkerAsync(this.FilterTextBox.Text);
            }
        }

        private void _filterWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Read once so the staleness test and the retry use the same text.
            var currentFilterText = this.FilterTextBox.Text;
            bool queueAnotherRebuild = false;
            // A failed or cancelled run is retried with the current text; IsFiltering stays true
            // until a result matches, so an error that repeats keeps retrying.
            if (e.Error != null || e.Cancelled)
            {
                queueAnotherRebuild = true;
            }
            else
            {
                var result = e.Result as FilterWorkerResult;
                // A result is discarded if the text changed during the run or the row count no
                // longer matches, because indexes in VisiblePerRowIndex map one-to-one onto grid
                // rows.
                if (result == null || result.FilterText != currentFilterText || result.VisiblePerRowIndex == null || result.VisiblePerRowIndex.Count != this.Grid.Rows.Count)
                {
                    queueAnotherRebuild = true;
                }
                else
                {
                    queueAnotherRebuild = false;
                    // BeginUpdate/EndUpdate wrap the loop so the grid repaints once rather than
                    // per row.
                    this.Grid.BeginUpdate();
                    UpdateRowVisibility(result.VisiblePerRowIndex);
                    this.Grid.EndUpdate();

                    // Only a successfully applied result clears IsFiltering.
                    this.IsFiltering = false;
                    IsFilteringChanged?.Invoke(this, null);
                }
            }

            if (queueAnotherRebuild == true && _filterWorker != null)
            {
                // Try again, because text has changed since we queued
                if (_filterWorker.IsBusy == false)
                {
                    _filterWorker.RunWorkerAsync(currentFilterText);
                }
            }
        }

        /// <summary>
        /// Expects visiblePerRowIndex to hold at least Grid.Rows.Count entries; a shorter list
        /// throws.
        /// </summary>
        private void UpdateRowVisibility(List<bool> visiblePerRowIndex)
        {
            for (int x = 0; x < this.Grid.Rows.Count; x++)
            {
                this.Grid.Rows[x].Visible = visiblePerRowIndex[x];
            }

            // A current cell or selection on a now-hidden row clears all cell and row selections,
            // not only the hidden ones.
            if (this.Grid.CurCell?.Row?.Visible == false ||
                iGridHelper.GetSelectedRows(this.Grid).Any(x => x.Visible == false))
            {
                iGridHelper.ClearGridSelections(this.Grid, ClearCells: true, ClearRows: true);
            }

            if (this.Grid.CurCell != null)
            {
                // Firing this causes the selected row to be scrolled into view
                // Its sometimes confusing to the user to see their selected row scrolled
                // outside of the visible grid area, so fire it if we need to.
                this.Grid.CurCell.EnsureVisible();
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread, so it reads grid cells off the UI thread.
        /// </summary>
        private void _filterWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            var worker = sender as BackgroundWorker;

            var filterText = (string)e.Argument;
            var returnValue = new FilterWorkerResult();
            // Result is assigned before work so a cancelled run still carries the object; the
            // completed handler ignores it because Cancelled is checked first.
            e.Result = returnValue;

            returnValue.FilterText = filterText;
            List<bool> visiblePerRowIndex;
            DetermineRowVisibility(worker, filterText, out visiblePerRowIndex);
            returnValue.VisiblePerRowIndex = visiblePerRowIndex;
        }

        private void DetermineRowVisibility(BackgroundWorker worker, string filterText, out List<bool> visiblePerRowIndex)
        {
            // On cancellation the list is returned short, which would fail the row-count check if
            // it were ever applied.
            visiblePerRowIndex = new List<bool>(this.Grid.Rows.Count);
            // Null or empty text shows every row.
            if (string.IsNullOrEmpty(filterText))
            {
                for (int x = 0; x < Grid.Rows.Count; x++)
                {
                    visiblePerRowIndex.Add(true);
                }
            }
            else if (this.Grid.Rows.Count > 0)
            {
                foreach (iGRow row in Grid.Rows)
                {
                    if (worker?.CancellationPending == true)
                    {
                        return;
                    }

                    bool rowVisible = false;
                    foreach (iGCell cell in row.Cells)
                    {
                        // A null ColumnIndexesToSearch means every column; hidden columns are
                        // never searched either way.
                        if (ColumnIndexesToSearch == null || ColumnIndexesToSearch.Contains(cell.ColIndex))
                        {
                            if (cell.Col?.Visible == true)
                            {
                                string value = cell.Text;
                                // Case-insensitive substring match in the current culture; a row
                                // shows if any searched cell contains the text. For example "ab"
                                // matches "CAB".
                                if (value?.IndexOf(filterText, StringComparison.CurrentCultureIgnoreCase) >= 0)
                                {
                                    rowVisible = true;
                                    break;
                                }
                            }
                        }
                    }
                    visiblePerRowIndex.Add(rowVisible);
                }
            }
        }

        /// <summary>
        /// Unhooks TextChanged from FilterTextBox.
        /// </summary>
        public void Dispose()
        {
            this.FilterTextBox.TextChanged -= FilterTextBox_TextChanged;
            if (_filterWorker != null)
            {
                _filterWorker.Dispose();
                _filterWorker = null;
            }
        }
    }
}
