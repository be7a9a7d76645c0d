/*
 * Lets a user pick a product list question and one of its answers, tick the tiles that belong to
 * that pair, and save the pairing. The constructor loads the questions, the tiles and the whole
 * question-answer-to-tile mapping, keeps the mapping in memory, selects the first question and
 * takes an edit lock. Changing the question selects its first answer. Changing the answer first
 * offers to save pending edits and then resets every tile's IsAssigned from the cached mapping.
 * Each edit recomputes IsDirty against the cache, Save writes the database and updates the cache,
 * and OnClosing offers a save and releases the lock.
 */
using TormeVex.WPF;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace WeltaRiaEditor.ProductLists
{
    public class ProductListQAtoTileMappingViewModel : BaseViewModel, IClosing
    {
        #region Private Fields

        private EditorAppObject _appObject;
        /// <summary>
        /// Passed to the lock and unlock calls; nothing in this class adds controls to it.
        /// </summary>
        private List<System.Windows.Forms.Control> _lockControls = new List<System.Windows.Forms.Control>();
        /// <summary>
        /// Null whenever no lock is held; set by ProcessLock and released in OnClosing.
        /// </summary>
        private Lock _lock;
        /// <summary>
        /// Saved tile IDs per question-answer pair, loaded once; Save replaces an entry so later
        /// dirty checks compare against what was just written.
        /// </summary>
        private Dictionary<ProductListQuestionAnswerKey, List<int>> _productListQAMapping;
        private ICommand _saveCommand;
        private ICommand _checkAllCommand;
        private ICommand _updateAssignedCommand;
        /// <summary>
        /// Every tile in display order; assignment state and saves read this list, so tiles hidden
        /// by the filter still take part in a save.
        /// </summary>
        private List<ProductListTileBaseViewModel> _allTiles;
        private List<ProductListTileBaseViewModel> _filteredTiles;
        private string _tileMappingFilter = string.Empty;
        private bool _isDirty;
        private bool _isEnabled = true;
        private List<ProductListQuestionViewModel> _questions;
        private ProductListQuestionViewModel _selectedQuestion;
        private ProductListAnswerViewModel _selectedAnswer;

        #endregion Private Fields

        #region Constructor

        public ProductListQAtoTileMappingViewModel(EditorAppObject appObject)
        {
            _appObject = appObject;

            // Get questions and answers from the database.
            List<ProductListQuestion> productListQuestions = _appObject.DataAccess.GetAllProductListQuestionAndAnswers();
            // Questions must exist before SelectedQuestion is set below, and are ordered by
            // DisplayOrder so index 0 is the first question shown.
            this.Questions = new List<ProductListQuestionViewModel>();
            if (productListQuestions != null && productListQuestions.Count > 0)
            {
                foreach (ProductListQuestion question in productListQuestions.OrderBy(x => x.DisplayOrder))
                {
                    this.Questions.Add(new ProductListQuestionViewModel(question));
                }
            }

            // Get tiles from the database.
            List<ProductListTile> productListTiles = _appObject.DataAccess.GetAllProductListTiles();
            this._allTiles = new List<ProductListTileBaseViewModel>();
            if (productListTiles != null && productListTiles.Count > 0)
            {
                productListTiles.Sort(new ProductListTile.DisplayOrderComparer());
                foreach (ProductListTile tile in productListTiles)
                {
                    this._allTiles.Add(new ProductListTileBaseViewModel(tile));
                }
            }
            // With an empty filter the view shows the same list instance as _allTiles.
            this.FilteredTiles = this._allTiles;

            // Get the question to answer to tile mapping from the database.
            Dictionary<ProductListQuestionAnswerKey, List<int>> productListQAMapping = _appObject.DataAccess.GetProductListQAToTileMapping();
            // Must be loaded before SelectedQuestion is set, because that setter cascades into
            // RefreshAssignedTiles, which reads this mapping.
            this._productListQAMapping = productListQAMapping;

            if (this.Questions.Count > 0)
            {
                // IsDirty is still false here, so the setter shows no save prompt; it selects the
                // first answer and fills in the tiles' assigned state.
                this.SelectedQuestion = this.Questions[0];
            }

            // The lock is taken after loading, so on failure the data stays visible but IsEnabled
            // false blocks CanSave and CanCheckAll.
            if (!ProcessLock())
            {
                this.IsEnabled = false;
            }
        }

        #endregion Constructor

        #region Private Methods

        /// <summary>
        /// Releases any lock already held, then creates and acquires a new one of this mapper's
        /// lock type for the current user. Returns false if the old lock cannot be released,
        /// leaving it in place, or if the new one cannot be acquired, leaving _lock null.
        /// </summary>
        private bool ProcessLock()
        {
            if (_lock != null)
            {
                if (_lock.ProcessUnLock(_appObject.DataAccess, _lockControls))
                {
                    _lock = null;
                }
                else
                {
                    return false;
                }
            }

            _lock = LockHelper.CreateLock(LockTypes.ProductListQAToTileMapper, _appObject.UserID, _appObject.UserName);

            if (!_lock.ProcessLock(_appObject.DataAccess, _lockControls))
            {
                _lock = null;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Sets each tile's IsAssigned from the cached list for the selected pair; a missing key,
        /// an empty list or no selection unassigns every tile.
        /// </summary>
        private void RefreshAssignedTiles()
        {
            if (this.SelectedQuestion != null && this.SelectedAnswer != null)
            {
                // Check all assigned tiles for the current selection.
                List<int> tileIDs = null;
                _productListQAMapping.TryGetValue(new ProductListQuestionAnswerKey(this.SelectedQuestion.QuestionID, this.SelectedAnswer.AnswerID), out tileIDs);

                foreach (ProductListTileBaseViewModel tile in _allTiles)
                {
                    if (tileIDs != null && tileIDs.Count > 0)
                    {
                        tile.IsAssigned = tileIDs.Contains(tile.TileID);
                    }
                    else
                    {
                        tile.IsAssigned = false;
                    }
                }
            }
            else
            {
                foreach (ProductListTileBaseViewModel tile in _allTiles)
                {
                    tile.IsAssigned = false;
                }
            }

            // The tiles now match the cache, so nothing is pending.
            this.IsDirty = false;
        }

        /// <summary>
        /// selectedObjects must be an IList of tile view models, such as a list's selected items;
        /// any other element type makes the cast throw.
        /// </summary>
        public void ToggleSelectedAssigned(object selectedObjects)
        {
            // Get selected tiles.
            List<ProductListTileBaseViewModel> selectedTiles = ((IList)selectedObjects).Cast<ProductListTileBaseViewModel>().ToList();

            // Make sure all selected tiles are Assigned first.
            bool newStatusIsAssigned = !selectedTiles.All(x => x.IsAssigned);

            foreach (ProductListTileBaseViewModel tile in selectedTiles)
            {
                tile.IsAssigned = newStatusIsAssigned;
            }

            UpdateAssigned();
        }

        #endregion Private Methods

        #region Public Properties

        public ICommand SaveCommand
        {
            get
            {
                if (_saveCommand == null)
                {
                    _saveCommand = new RelayCommand(Save, CanSave);
                }

                return _saveCommand;
            }
        }

        /// <summary>
        /// The command stays unavailable without both a question and an answer, which Save reads
        /// without null checks.
        /// </summary>
        private bool CanSave()
        {
            return IsDirty && IsEnabled && this.SelectedQuestion != null && this.SelectedAnswer != null;
        }

        /// <summary>
        /// Collects the assigned tiles from _allTiles, not FilteredTiles, so a filter never drops
        /// hidden assignments from the save.
        /// </summary>
        private void Save()
        {
            Guid questionID = this.SelectedQuestion.QuestionID;
            Guid answerID = this.SelectedAnswer.AnswerID;
            List<int> tileIDs = new List<int>();

            foreach (ProductListTileBaseViewModel tile in _allTiles.Where(x => x.IsAssigned))
            {
                tileIDs.Add(tile.TileID);
            }

            _appObject.DataAccess.SaveProductListQAToTileMapping(questionID, answerID, tileIDs);
            _appObject.ChangeControl.SaveChange(string.Format("Product List QA to Tile mapping updated for {0} answer {1}.", this.SelectedQuestion.DisplayName, this.SelectedAnswer.DisplayName), ChangeControlActions.Saved, ChangeControlObjectTypes.ProductListQAMapping, (int)ChangeControlObjectTypes.ProductListQAMapping, (int)ChangeControlObjectTypes.NoObjectType);
            // The cache is updated only after the database call returns, so an exception there
            // leaves the old cached list for dirty checks.
            _productListQAMapping[new ProductListQuestionAnswerKey(questionID, answerID)] = tileIDs;
            MessageBox.Show(Strings.SuccessfullySaved, this.Title, MessageBoxButton.OK);
            this.IsDirty = false;
        }

        public ICommand CheckAllCommand
        {
            get
            {
                if (_checkAllCommand == null)
                {
                    _checkAllCommand = new RelayCommand<bool>(CheckAll, CanCheckAll);
                }

                return _checkAllCommand;
            }
        }

        private bool CanCheckAll(bool isAssigned)
        {
            return IsEnabled;
        }

        /// <summary>
        /// Only the visible tiles change. With a filter showing 2 of 10 tiles, checking all marks
        /// those 2 and leaves the other 8 as they were.
        /// </summary>
        private void CheckAll(bool isAssigned)
        {
            foreach (ProductListTileBaseViewModel tile in this.FilteredTiles)
            {
                tile.IsAssigned = isAssigned;
            }

            UpdateAssigned();
        }

        public ICommand UpdateAssignedCommand
        {
            get
            {
                if (_updateAssignedCommand == null)
                {
                    _updateAssignedCommand = new RelayCommand(UpdateAssigned);
                }

                return _updateAssignedCommand;
            }
        }

        /// <summary>
        /// Recomputes IsDirty from every assigned tile; with no question or answer selected,
        /// IsDirty is left unchanged.
        /// </summary>
        private void UpdateAssigned()
        {
            if (this.SelectedQuestion != null && this.SelectedAnswer != null)
            {
                Guid questionID = this.SelectedQuestion.QuestionID;
                Guid answerID = this.SelectedAnswer.AnswerID;
                List<int> tileIDs = new List<int>();
                foreach (ProductListTileBaseViewModel tile in _allTiles.Where(x => x.IsAssigned))
                {
                    tileIDs.Add(tile.TileID);
                }

                // Check if the tile IDs are the same.
                List<int> savedTileIDs;
                if (_productListQAMapping.TryGetValue(new ProductListQuestionAnswerKey(questionID, answerID), out savedTileIDs))
                {
                    // CompareListsOfInts sorts both lists, so saved [3, 1] and checked [1, 3] are
                    // equal and the view is not dirty.
                    this.IsDirty = !ProductListHelper.CompareListsOfInts(savedTileIDs, tileIDs);
                }
                else
                {
                    // With no saved entry for the pair, only a non-empty selection counts as a
                    // change.
                    this.IsDirty = tileIDs.Count != 0;
                }
            }
        }

        public string TileMappingFilter
        {
            get
            {
                return _tileMappingFilter;
            }
            set
            {
                // Filtering reruns only when the text actually changes.
                if (_tileMappingFilter != value)
                {
                    _tileMappingFilter = value;
                    OnPropertyChanged(nameof(TileMappingFilter));
                    FilterTiles();
                }
            }
        }

        /// <summary>
        /// A null or whitespace filter shows all tiles. Otherwise a tile is kept when the text
        /// occurs, ignoring case, in its DisplayName, BackendName, Header or Description; "box"
        /// matches a header "Gift Box".
        /// </summary>
        private void FilterTiles()
        {
            if (string.IsNullOrWhiteSpace(this.TileMappingFilter))
            {
                this.FilteredTiles = this._allTiles;
            }
            else
            {
                List<ProductListTileBaseViewModel> filteredTiles = new List<ProductListTileBaseViewModel>();
                foreach (ProductListTileBaseViewModel tile in _allTiles.Where(x => x.DisplayName.IndexOf(this.TileMappingFilter, StringComparison.OrdinalIgnoreCase) >= 0 ||
                                                                                    x.BackendName.IndexOf(this.TileMappingFilter, StringComparison.OrdinalIgnoreCase) >= 0 ||
                                                                                    x.Header.IndexOf(this.TileMappingFilter, StringComparison.OrdinalIgnoreCase) >= 0 ||
                                                                                    x.Description.IndexOf(this.TileMappingFilter, StringComparison.OrdinalIgnoreCase) >= 0))
                {
                    filteredTiles.Add(tile);
                }

                this.FilteredTiles = filteredTiles;
            }
        }

        /// <summary>
        /// Returns false only when the user cancels a pending save, and in that case the lock is
        /// kept so editing can go on.
        /// </summary>
        public bool OnClosing()
        {
            bool continueClosing = true;

            if (this.IsDirty)
            {
                MessageBoxResult result = MessageBox.Show(Strings.DoYouWantToSaveYourChanges, Title, MessageBoxButton.YesNoCancel);
                if (result == MessageBoxResult.Yes)
                {
                    Save();
                    continueClosing = true;
                }
                else if (result == MessageBoxResult.No)
                {
                    continueClosing = true;
                }
                else if (result == MessageBoxResult.Cancel)
                {
                    continueClosing = false;
                }
            }

            // The lock is released only when closing goes ahead; this unlock call is made without
            // the controls list.
            if (continueClosing && _lock != null)
            {
                _lock.ProcessUnLock(_appObject.DataAccess);
            }

            return continueClosing;
        }

        public List<ProductListTileBaseViewModel> FilteredTiles
        {
            get
            {
                return _filteredTiles;
            }
            set
            {
                _filteredTiles = value;
                OnPropertyChanged(nameof(FilteredTiles));
            }
        }

        /// <summary>
        /// Raises a change notification on every set, even when the value is the same.
        /// </summary>
        public bool IsDirty
        {
            get
            {
                return _isDirty;
            }
            set
            {
                _isDirty = value;
                OnPropertyChanged(nameof(IsDirty));
            }
        }

        public List<ProductListQuestionViewModel> Questions
        {
            get
            {
                return _questions;
            }
            set
            {
                _questions = value;
                OnPropertyChanged(nameof(Questions));
            }
        }

        public ProductListQuestionViewModel SelectedQuestion
        {
            get
            {
                return _selectedQuestion;
            }
            set
            {
                // Pending edits are handled before the field changes, so Save still uses the old
                // question and answer.
                if (value != this.SelectedQuestion)
                {
                    HandleSaveOnSelectionChange();
                    _selectedQuestion = value;
                    OnPropertyChanged(nameof(SelectedQuestion));

                    // Setting SelectedAnswer reaches HandleSaveOnSelectionChange again, but
                    // IsDirty is already false by then, so the user sees only one prompt.
                    if (this.SelectedQuestion != null && this.SelectedQuestion.Answers.Count > 0)
                    {
                        this.SelectedAnswer = this.SelectedQuestion.Answers[0];
                    }
                    else
                    {
                        this.SelectedAnswer = null;
                    }
                }
            }
        }

        public ProductListAnswerViewModel SelectedAnswer
        {
            get
            {
                return _selectedAnswer;
            }
            set
            {
                if (_selectedAnswer != value)
                {
                    // As with the question, pending edits are saved or dropped before the field
                    // changes; RefreshAssignedTiles then reloads the tiles for the new pair.
                    HandleSaveOnSelectionChange();
                    _selectedAnswer = value;
                    OnPropertyChanged(nameof(SelectedAnswer));

                    RefreshAssignedTiles();
                }
            }
        }

        /// <summary>
        /// Offers only Yes or No, so a selection change cannot be cancelled. Answering No clears
        /// IsDirty, and the refresh that follows overwrites the unsaved tile states.
        /// </summary>
        private void HandleSaveOnSelectionChange()
        {
            if (this.IsDirty)
            {
                if (MessageBox.Show(Strings.DoYouWantToSaveYourChanges, this.Title, MessageBoxButton.YesNo) == MessageBoxResult.Yes)
                {
                    Save();
                }
                else
                {
                    this.IsDirty = false;
                }
            }
        }

        public string Title
        {
            get
            {
                return Strings.ProductListQuestionAnswerToTileMappingFormTitle;
            }
        }

        /// <summary>
        /// False when ProcessLock fails, which disables saving and check-all for the whole session.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return _isEnabled;
            }
            set
            {
                _isEnabled = value;
                OnPropertyChanged(nameof(IsEnabled));
            }
        }

        #endregion Public Properties
    }
}
