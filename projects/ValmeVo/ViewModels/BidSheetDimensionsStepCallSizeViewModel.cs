/*
 * Builds the width-by-height grid of call sizes for a bid sheet wizard step, keeping only the
 * sizes that every selected window set shares. LoadStep loads once, while Cells is empty.
 * LoadCallSizes runs a custom function for each window set, narrows the headers and cells to their
 * common names, then hands the results to the shared BidSheet. The commands set IsSelected across
 * a column, a row or the whole grid. IsValidToAdvance needs at least one selected cell.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using ValmeVoTypes;
using ZALDETIA.CallOldParadigm;
using System.ComponentModel;

namespace ValmeVo.ViewModels
{
    /// <summary>
    /// The view model for the step
    /// </summary>
    class BidSheetDimensionsStepCallSizeViewModel : ABidSheetDimensionsStepViewModelBase
    {
        private string m_name;
        private bool m_hasDimensionData = false;

        public List<CallSizeHeader> WidthHeaders { get; set; }
        public List<CallSizeHeader> HeightHeaders { get; set; }
        /// <summary>
        /// After a merge, each cell's Column and Row are positions in WidthHeaders and
        /// HeightHeaders.
        /// </summary>
        public List<CallSizeCell> Cells { get; set; }

        public BidSheetDimensionsStepCallSizeViewModel(string name, BidSheet bidSheet)
        {
            this.m_name = name;
            this.m_bidSheet = bidSheet;
            this.m_oAppObject = bidSheet.AppObject;
            this.m_gClientId = bidSheet.ClientID;
            this.m_oVersionInfo = bidSheet.VersionInfo;

            this.WidthHeaders = new List<CallSizeHeader>();
            this.HeightHeaders = new List<CallSizeHeader>();
            this.Cells = new List<CallSizeCell>();

            // The width and height commands expect a two-element object array, while select-all
            // expects a bool.
            this.SelectWidthCommand = new RelayCommand<object>(this.SelectWidth);
            this.SelectHeightCommand = new RelayCommand<object>(this.SelectHeight);
            this.SelectAllCommand = new RelayCommand<bool>(this.SelectAll);
        }

        #region Commands

        /// <summary>
        /// Sets whether all the cells of a certain width are selected
        /// </summary>
        public ICommand SelectWidthCommand { get; set; }
        public void SelectWidth(object parameter )
        {
            // Element 0 must be a boxed int column position and element 1 a bool?; a null state
            // throws at .Value.
            var parameterArray = (object[])parameter;

            var widthIndex = (int) parameterArray[0];
            var isSelected = (bool?) parameterArray[1];

            // Every cell in the column gets the same state; a column with gaps simply updates
            // fewer cells.
            var cellsToUpdate = this.Cells.FindAll(c => c.Column == widthIndex );

            foreach( var cell in cellsToUpdate )
            {
                cell.IsSelected = isSelected.Value;
            }
        }

        /// <summary>
        /// Sets whether all the cells of a certain height are selected
        /// </summary>
        public ICommand SelectHeightCommand { get; set; }
        public void SelectHeight( object parameter )
        {
            var parameterArray = (object[])parameter;

            var heightIndex = (int)parameterArray[0];
            var isSelected = (bool?)parameterArray[1];

            // Matches on Row, the cell's height position, mirroring SelectWidth.
            var cellsToUpdate = this.Cells.FindAll(c => c.Row == heightIndex );

            foreach (var cell in cellsToUpdate)
            {
                cell.IsSelected = isSelected.Value;
            }
        }

        /// <summary>
        /// Sets all the cells to selected 
        /// </summary>
        public ICommand SelectAllCommand { get; set; }
        public void SelectAll( bool isSelected )
        {
            foreach( var cell in this.Cells )
            {
                cell.IsSelected = isSelected;
            }
        }

        #endregion Commands

        public override string DisplayName
        {
            get
            {
                return this.m_name;
            }
        }

        public override bool IsValidToAdvance()
        {
            // Sets IsReady as a side effect, so the step's readiness follows the check; an empty
            // grid is never ready.
            this.IsReady = this.Cells.Any(c => c.IsSelected);
            return this.IsReady;
        }

        public override void LoadStep()
        {
            // Loading only when empty keeps earlier selections when the user returns to this step;
            // a load that produced no cells is retried next time.
            if( this.Cells.Count == 0 )
            {
                this.LoadCallSizes();
            }
        }

        public override bool HasDimensionData
        {
            get { return this.m_hasDimensionData; }
            protected set
            {
                if( value != this.m_hasDimensionData )
                {
                    this.m_hasDimensionData = value;
                    this.OnPropertyChanged("HasDimensionData");
                }
            }
        }

        /// <summary>
        /// Loads the call sizes for each window set
        /// Two cases: 
        ///     1) this is the first window set getting information from selection screen
        ///     2) user has gone back and changed the windows, removing/adding a windowset
        /// Runs a custom function for each windowset to get that information
        /// </summary>
        private void LoadCallSizes()
        {
            var callConfigurator = GetCallConfigurator();

            // Detaches the handlers from the cells about to be replaced, so discarded cells no
            // longer raise Cells changes; the final set is attached further down.
            foreach (var cell in this.Cells)
            {
                cell.PropertyChanged -= this.OnCellChanged;
            }

            // The first window set seeds the grid, and each later one can only narrow it.
            bool isFirstRun = true;

            foreach( var bidWS in this.m_bidSheet.SelectedWindowsets )
            {
                var retWidths = new List<CallSizeHeader>();
                var retHeights = new List<CallSizeHeader>();
                var retCells = new List<CallSizeCell>();

                // The custom function fills the three empty lists passed in the argument array.
                callConfigurator.RunCustomPKFunction(bidWS.BrandID, 215, "GetCallSizesForBidSheet", true,
                    new object[] { bidWS.WSID, retWidths, retHeights, retCells });

                if( isFirstRun )
                {
                    this.WidthHeaders = retWidths;
                    this.HeightHeaders = retHeights;
                    this.Cells = retCells;

                    isFirstRun = false;
                }
                else
                {
                    // The relevant lists hold the kept positions in the current headers. The next
                    // lists hold, at the same slot, the matching positions in this window set's
                    // headers.
                    var finalWidths = new List<CallSizeHeader>();
                    var finalHeights = new List<CallSizeHeader>();
                    var finalCells = new List<CallSizeCell>();

                    var relevantWidthIndices = new List<int>();
                    var nextWidthIndices = new List<int>();

                    var relevantHeightIndices = new List<int>();
                    var nextHeightIndices = new List<int>();

                    for( int i = 0; i < this.WidthHeaders.Count; i++ )
                    {
                        string curWidthHeaderName = this.WidthHeaders[i].Name;
                        // Headers match by Name, and the order of the current headers is kept. For
                        // example, current widths [24, 36, 48] and new widths [36, 48, 60] give
                        // finalWidths [36 at 0, 48 at 1], relevantWidthIndices [1, 2] and
                        // nextWidthIndices [0, 1].
                        int nextWidthIndex = retWidths.FindIndex(h => curWidthHeaderName == h.Name);

                        if(nextWidthIndex != -1 )
                        {
                            finalWidths.Add(new CallSizeHeader()
                            {
                                Name = curWidthHeaderName,
                                Index = finalWidths.Count
                            });

                            relevantWidthIndices.Add(i);
                            nextWidthIndices.Add(nextWidthIndex);
                        }
                    }

                    for( int i = 0; i < this.HeightHeaders.Count; i++ )
                    {
                        string curHeightHeaderName = this.HeightHeaders[i].Name;
                        int nextHeightIndex = retHeights.FindIndex(h => curHeightHeaderName == h.Name);

                        if( nextHeightIndex != -1 )
                        {
                            finalHeights.Add(new CallSizeHeader()
                            {
                                Name = curHeightHeaderName,
                                Index = finalHeights.Count
                            });

                            relevantHeightIndices.Add(i);
                            nextHeightIndices.Add(nextHeightIndex);
                        }
                    }

                    // A cell survives only if its column and row both survive and this window set
                    // has a cell at the mapped position. Continuing the example, a cell at Column
                    // 2 maps to newWidthIdx 1. It is kept, as Column 1, only if retCells has a
                    // cell at Column 1 (nextWidthIndices[1]) and the mapped row; a cell at Column
                    // 0 is dropped.
                    foreach( var cell in this.Cells )
                    {
                        int newWidthIdx = relevantWidthIndices.IndexOf(cell.Column);
                        int newHeightIdx = relevantHeightIndices.IndexOf(cell.Row);

                        if( newWidthIdx != -1 && 
                            newHeightIdx != -1 &&
                            retCells.FirstOrDefault(c => c.Column == nextWidthIndices[newWidthIdx] && c.Row == nextHeightIndices[newHeightIdx]) != null )
                        {
                            // New cells carry only Column and Row, so IsSelected and any other
                            // state of the old cell is not copied.
                            finalCells.Add(new CallSizeCell()
                            {
                                Column = newWidthIdx,
                                Row = newHeightIdx
                            });
                        }
                    }

                    // Header Index values are renumbered 0..n-1 here, which matches the cells' new
                    // Column and Row.
                    this.WidthHeaders = finalWidths;
                    this.HeightHeaders = finalHeights;
                    this.Cells = finalCells;
                }
            }

            foreach( var cell in this.Cells )
            {
                cell.PropertyChanged += this.OnCellChanged;
            }

            // First, grab the headers from the call sizes
            m_bidSheet.WidthHeaders = this.WidthHeaders;
            m_bidSheet.HeightHeaders = this.HeightHeaders;
            m_bidSheet.CallSizeCells = this.Cells;

            // False when there are no selected window sets or no size is common to all of them;
            // the setter raises a change only when the value flips.
            this.HasDimensionData = this.Cells.Count > 0;
        }

        private void OnCellChanged( object sender, PropertyChangedEventArgs e )
        {
            // Any property change on any cell is reported as a change of Cells, whatever property
            // changed.
            this.OnPropertyChanged("Cells");
        }
    }
}
