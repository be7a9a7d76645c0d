/*
 * Shows one small tile per differs-breakout sub-question of a question, plus one shared
 * multichoice answer list for whichever breakout is selected. The full constructor only stores its
 * inputs. Initialize then builds the tiles and caches each breakout's answer controls in
 * _answersForBreakouts, and UpdateSelectedBreakoutQuestions marks the selected tile and loads its
 * cached answers into the list, which it creates once and then reuses. A left press and release on
 * the same tile either opens its info link or switches the breakout, and moving the mouse moves
 * keyboard focus between tiles. Events from the list and the tiles are passed on to the owner.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using WeltaRia.BusinessLogic;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Configurator.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.UI;
using System.Threading;
using System.Collections.ObjectModel;
using System.Windows.Media.Effects;
using TormeVex.PerformanceData;

namespace WeltaRia.DECGraphic.Steps.Questions
{
	using Point = System.Windows.Point; // the model's WeltaRia.Point would be found first
	/// <summary>
	/// Interaction logic for StepsDiffersMultiChoiceUnitWithAnswer.xaml
	/// </summary>
	public partial class StepsDiffersMultiChoiceUnitWithAnswer : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Raised from UpdateSelectedBreakoutQuestions, only for the breakout that matches
        /// _selectedBreakoutIndex, with a flag that tells the first load apart from later switches.
        /// </summary>
        public event DiffersBreakoutSelectedEventHandler DiffersBreakoutSelected;
        public event SelectAnswerEventHandler SelectAnswer;
        public event PreviewAnswerDrawingEventHandler PreviewAnswerDrawing;
        public event QuoteClonedEventHandler QuoteCloned;

        public event AnswerListLostFocusEventHandler AnswerListLostFocus;

        private bool CanRecordPerformanceData
        {
            // Performance records are written only when recording is switched on in the app object
            // and the static recorder exists. Any missing link in the chain yields false instead
            // of an exception.
            get { return (_configInfo != null && _configInfo.ConfiguratorAppObject != null && _configInfo.ConfiguratorAppObject.RecordPerformanceData && AddPerformanceDataStatic.AddPerformanceDataObject != null); }
        }
        //folder path for files in images/Static directory or Client/DecGraphics/images/Static/CUSTOMER directory
        private string _imagesFolderPath = string.Empty;
        //folder path for localized images - images/Localized or Client/DecGraphics/images/Localized/CUSTOMER
        private string _imagesLocalizedFolderPath = string.Empty;

        private QuestionInformation _currentQuestion;
        private CombinedProductSelectionAndDECConfiguration _configInfo;
        private Favorites _favorites;
        private NumericDisplayParameters _numericDisplayParameters;
        private bool _callWidthDimensionUsesDiffersBreakout;
        private bool _callHeightDimensionUsesDiffersBreakout;
        private ProductTreeInfo _productTree;
        private QuestionSectionInformation _productSelectionSection;
        /// <summary>
        /// Last pointer position accepted by the mouse-move handler. It is updated only when the
        /// pointer moves more than one unit on an axis.
        /// </summary>
        private Point _mousePosition = new Point();
        /// <summary>
        /// Passed by ref to ConfigurationHelper.LoadImageBackground together with the two folder
        /// paths, so values filled in by one call are handed to the next tile.
        /// </summary>
        private System.Windows.Forms.ImageList _staticImages;
        private ComputedSizeInformation _computedSizeInformation;

        //last image with "mouse down" event
        private ISelectedAnswerWPF _mouseDownImage = null;
        /// <summary>
        /// Tile currently drawn as focused, or null. UnfocusImage resets it to null.
        /// </summary>
        private BaseAnswerControlWPF _currentlyFocusedImage = null;
        /// <summary>
        /// Keyed by each breakout's DiffersBreakoutIndex, while UpdateSelectedBreakoutQuestions
        /// reads it by loop position. Its keys must therefore run 0..n-1 in the same order as
        /// SubQuestions and the tiles in the panel.
        /// </summary>
        private Dictionary<int, BreakoutAnswersInfo> _answersForBreakouts;
        /// <summary>
        /// Position of the selected breakout. A value outside the tile range deselects every tile
        /// and leaves the answer list unchanged.
        /// </summary>
        private int _selectedBreakoutIndex;
        private StepsQuestionDisplayType _questionDisplayType;
        private clsQuotation _clonedQuote;
        private CustomerPricingOutput _currentCustomerPricing;
        private DimensionList _tipToTipDimensionList;
        private WindowGroupCloneSnapshot _windowGroupCloneSnapshot;
        private IAppDataAccess _clonedDataAccess;
        private bool _doPriceDiffs;
        private List<Guid> _selectedImageIDs;
        private List<QuestionSectionInformation> _questionSections;
        private Window _parentWindow;

        /// <summary>
        /// Only loads the XAML. The question and config fields stay unset, so only the full
        /// constructor prepares the control for Initialize.
        /// </summary>
        public StepsDiffersMultiChoiceUnitWithAnswer()
        {
            this.InitializeComponent();
        }

        public StepsDiffersMultiChoiceUnitWithAnswer(QuestionInformation question, int selectedBreakoutIndex, CombinedProductSelectionAndDECConfiguration configInfo, ProductTreeInfo productTree, ComputedSizeInformation computedSizeInformation, NumericDisplayParameters numericDisplayParameters,
            bool callWidthDimensionUsesDiffersBreakout, bool callHeightDimensionUsesDiffersBreakout, QuestionSectionInformation productSelectionSection, StepsQuestionDisplayType displayType,
            System.Collections.ObjectModel.Collection<ResourceDictionary> mergedDictionary, clsQuotation clonedQuote, CustomerPricingOutput currentCustomerPricing, DimensionList tipToTipDimensionList,
            WindowGroupCloneSnapshot windowGroupCloneSnapshot, IAppDataAccess clonedDataAccess, bool doPriceDiffs, List<Guid> selectedImageIDs, List<QuestionSectionInformation> questionSections, Window parentWindow)
            : this()
        {
            // The caller's dictionaries are merged before anything else, so the styles are in
            // this.Resources when the tiles and the answer list are built later. A null collection
            // just skips merging.
            if (mergedDictionary != null)
            {
                foreach (ResourceDictionary item in mergedDictionary)
                {
                    this.Resources.MergedDictionaries.Add(item);
                }
            }
            // References are stored as given, and no controls are built until Initialize is
            // called.
            _currentQuestion = question;
            _configInfo = configInfo;
            _selectedBreakoutIndex = selectedBreakoutIndex;
            _computedSizeInformation = computedSizeInformation;
            _productTree = productTree;
            _numericDisplayParameters = numericDisplayParameters;
            _callWidthDimensionUsesDiffersBreakout = callWidthDimensionUsesDiffersBreakout;
            _callHeightDimensionUsesDiffersBreakout = callHeightDimensionUsesDiffersBreakout;
            _productSelectionSection = productSelectionSection;
            _questionDisplayType = displayType;

            _clonedQuote = clonedQuote;
            _currentCustomerPricing = currentCustomerPricing;
            _tipToTipDimensionList = tipToTipDimensionList;
            _windowGroupCloneSnapshot = windowGroupCloneSnapshot;
            _clonedDataAccess = clonedDataAccess;
            _doPriceDiffs = doPriceDiffs;
            _selectedImageIDs = selectedImageIDs;
            _questionSections = questionSections;
            _parentWindow = parentWindow;
        }

        public void Initialize()
        {
            // Calling this again clears the tile panel and rebuilds the breakout cache from the
            // current question.
            RefreshQuestionAnswers();
        }

        /// <summary>
        /// If the question has no differs-breakout sub-questions, the panel is just cleared. In
        /// that case no cache is built and no breakout is selected.
        /// </summary>
        private void RefreshQuestionAnswers()
        {
            wrapPanelUnitWithAnswer.Children.Clear();
            BaseAnswerControlWPF currentControl = null;
            bool breakouts = false;
            List<BaseAnswerControlWPF> newAnswers = null;
            if (_currentQuestion.HasDiffersBreakoutQuestions)
            {
                this._answersForBreakouts = new Dictionary<int, BreakoutAnswersInfo>();

                // The current thread cultures are captured once and handed to every
                // background-image load in the loop.
                var localInfo = new ThreadCultureParameters() { ThreadCulture = System.Threading.Thread.CurrentThread.CurrentCulture, ThreadUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture };

                // loop for each break out question
                foreach (QuestionInformation breakoutQuestion in _currentQuestion.SubQuestions)
                {
                    AnswerPredictionParameters answerPricingParams = null;
                    // Pricing-difference parameters are built only when price diffs are on.
                    // Otherwise null is passed and the helper gets no pricing context.
                    if (_doPriceDiffs)
                    {
                        answerPricingParams = new AnswerPredictionParameters() { CurrentAnswerPricing = _currentCustomerPricing, Question = breakoutQuestion, TipToTipDimensions = _tipToTipDimensionList, 
                            WindowGroupSnapShot = _windowGroupCloneSnapshot, DataAccess = _clonedDataAccess, DoCustomerPricingDifferences = _doPriceDiffs, SelectedImageIDs = _selectedImageIDs };
                    }
                    // Builds the answer controls for this breakout and puts an optional control in
                    // currentControl, which becomes the tile template. AnswerControl_QuoteCloned
                    // is passed in so quote clones from these answers reach this control's
                    // QuoteCloned event.
                    newAnswers = ConfigurationHelper.RefreshQuestionAnswers(breakoutQuestion, out currentControl, _configInfo, null, ref _favorites, _numericDisplayParameters, _callWidthDimensionUsesDiffersBreakout, _callHeightDimensionUsesDiffersBreakout, _productTree, _productSelectionSection, out breakouts, this.Resources.MergedDictionaries, answerPricingParams, _clonedQuote, _questionSections, AnswerControl_QuoteCloned, true, _configInfo.ConfiguratorAppConfig.StepProductImageSize, _configInfo.ConfiguratorAppConfig.StepAnswerImageSmallSize);
                    // LoadImages starts as true so the first display of the breakout loads images.
                    // If two sub-questions share a DiffersBreakoutIndex, Dictionary.Add throws
                    // here.
                    _answersForBreakouts.Add(breakoutQuestion.DiffersBreakoutIndex, new BreakoutAnswersInfo(true, newAnswers));

                    // create a new answer control for the breakout
                    AnswerControlWPF answerControl = null;
                    // When the helper supplies a control, the tile is a clone of it with its
                    // background image loaded. Otherwise a blank answer control is used.
                    if (currentControl != null)
                    {
                        answerControl = ((AnswerControlWPF)currentControl).Clone();
                        ConfigurationHelper.LoadImageBackground(null, new List<BaseAnswerControlWPF> { answerControl }, breakoutQuestion.BrandID,
                            localInfo, _configInfo, ref _staticImages, ref _imagesFolderPath, ref _imagesLocalizedFolderPath, false);
                    }
                    else
                    {
                        answerControl = new AnswerControlWPF(_configInfo, false, true, null, null, null, null);
                    }

                    answerControl.SetOverallSize(_configInfo.ConfiguratorAppConfig.StepAnswerImageSmallSize, false);
                    // The tile label is the breakout's visual indicator followed by a colon, so
                    // "A" is shown as "A:".
                    answerControl.SetUnitDescriptor(breakoutQuestion.DiffersVisualIndicator + ":");
                    answerControl.MouseLeave += new MouseEventHandler(AnswerControl_MouseLeave);
                    // Tiles are added in sub-question order, so a tile's child index equals its
                    // sub-question position. UpdateSelectedBreakoutQuestions casts children by
                    // that index.
                    wrapPanelUnitWithAnswer.Children.Add(answerControl);
                    // Links the tile back to its breakout question. The mouse handlers read it to
                    // check the lock state and find the breakout index.
                    answerControl.AlternateQuestionSource = breakoutQuestion;

                    answerControl.ApplyDictionaryStylesForUnitSelectionAnswer(this.Resources.MergedDictionaries);
                    answerControl.AfterAddedToUI(_computedSizeInformation);
                    // The hard-stop icon is added only for breakouts that are both unlocked and
                    // marked as a hard stop.
                    if ((!breakoutQuestion.IsLocked) && (breakoutQuestion.StopType == 
                        StopTypeEnum.e_HardStop))
                    {
                        answerControl.AddIcon(ImageTypes.HardStop, null);
                    }
                }

                // Picks the breakout given to the constructor, with fromInitialLoad set to true
                // for listeners.
                UpdateSelectedBreakoutQuestions(true);
            }
        }

        private void AnswerControl_QuoteCloned(object sender, QuoteClonedEventArgs e)
        {
            // The original sender from the answer control is kept rather than replaced with this
            // control.
            if (this.QuoteCloned != null)
            {
                this.QuoteCloned(sender, e);
            }
        }

        //Mouse Leave event also fires on mouse up so that for clicks where mouse moves out of bounds of control, mouse down image gets reset and doesn't appear stuck down
        private void AnswerControl_MouseLeave(object sender, MouseEventArgs e)
        {
            // Only the tile recorded on mouse down is reset. Locked tiles are never drawn pressed,
            // so only unlocked ones are redrawn.
            if (sender == _mouseDownImage)
            {
                if (_mouseDownImage.AlternateQuestionSource != null && !_mouseDownImage.AlternateQuestionSource.IsLocked)
                {
                    _mouseDownImage.DisplayAsUnpressed();
                }
                _mouseDownImage = null;
            }
            if (sender == _currentlyFocusedImage)
            {
                //Value of Focusable property get reset when it move out of control, need to reset it so that focus doesn't transfer to any other controls. And focus set to an invisible control
                this.textNoItemFocused.Focusable = true;
                this.textNoItemFocused.Focus();
            }
        }

        /// <summary>
        /// Public way to switch breakouts by position, with no range check. It reports
        /// fromInitialLoad as false.
        /// </summary>
        public void SelectBreakoutQuestion(int breakoutIndex)
        {
            _selectedBreakoutIndex = breakoutIndex;
            UpdateSelectedBreakoutQuestions(false);
        }

        /// <summary>
        /// Walks every tile, selecting the one at _selectedBreakoutIndex and deselecting the rest.
        /// For example, with breakouts 0, 1 and 2 and index 1, tile 1 is selected, the list is
        /// loaded with sub-question 1's cached answers, tiles 0 and 2 are cleared, and one
        /// DiffersBreakoutSelected event fires.
        /// </summary>
        private void UpdateSelectedBreakoutQuestions(bool fromInitialLoad)
        {
            for (int i = 0; i < _answersForBreakouts.Keys.Count; i++)
            {
                AnswerControlWPF breakoutControl = (AnswerControlWPF)wrapPanelUnitWithAnswer.Children[i];
                if (i == _selectedBreakoutIndex)
                {
                    QuestionInformation questionForBreakout = _currentQuestion.SubQuestions[i];

                    //change the answer list
                    StepsQuestionMultichoiceControl currentControl = null;
                    // The answer list is created and its four events are subscribed only when the
                    // list panel is empty. Later selections reuse child 0, so handlers are never
                    // attached twice.
                    if (wrapPanelAnswerList.Children == null || wrapPanelAnswerList.Children.Count == 0)
                    {
                        //create a new answer list for the question from the subcategory
                        currentControl = new StepsQuestionMultichoiceControl(_productSelectionSection, _configInfo, questionForBreakout, _numericDisplayParameters,
                            _productTree, _computedSizeInformation, true, _questionDisplayType == StepsQuestionDisplayType.MultiChoiceSmallIcons, this.Resources.MergedDictionaries, _parentWindow);
                        currentControl.AnswerListLostFocus += new AnswerListLostFocusEventHandler(MultiChoiceControl_AnswerListLostFocus);
                        currentControl.PreviewAnswerDrawing += new PreviewAnswerDrawingEventHandler(MultiChoiceControl_PreviewAnswerDrawing);
                        currentControl.SelectAnswer += new SelectAnswerEventHandler(MultiChoiceControl_SelectAnswer);
                        currentControl.QuoteCloned += new QuoteClonedEventHandler(MultiChoiceControl_QuoteCloned);
                        wrapPanelAnswerList.Children.Add(currentControl);
                    }
                    else
                    {
                        currentControl = (StepsQuestionMultichoiceControl)wrapPanelAnswerList.Children[0];
                    }

                    var newInfo = _answersForBreakouts[i];
                    // Loads the selected breakout's cached answers into the shared list, passing
                    // LoadImages so images are loaded only while the flag is still true.
                    currentControl.RefreshQuestionAnswers(questionForBreakout, newInfo.NewAnswers, newInfo.LoadImages, _clonedQuote, _currentCustomerPricing, _tipToTipDimensionList,
                        _windowGroupCloneSnapshot, _clonedDataAccess, _doPriceDiffs, _selectedImageIDs, _questionSections);
                    // The cache entry is replaced with LoadImages set to false, so showing this
                    // breakout again reuses the answers without reloading images.
                    _answersForBreakouts[i] = new BreakoutAnswersInfo(false, newInfo.NewAnswers);

                    breakoutControl.Selected = true;

                    // Raised only after the list holds the new breakout's answers and the tile is
                    // marked as selected.
                    if (DiffersBreakoutSelected != null)
                    {
                        DiffersBreakoutSelected(this, new DiffersBreakoutSelectedEventArgs(i, fromInitialLoad));
                    }

                }
                else
                {
                    breakoutControl.Selected = false;
                }
            }
        }

        /// <summary>
        /// Quote clones from the answer list are passed on with the list as sender.
        /// </summary>
        private void MultiChoiceControl_QuoteCloned(object sender, QuoteClonedEventArgs e)
        {
            if (this.QuoteCloned != null)
            {
                this.QuoteCloned(sender, e);
            }
        }

		private void MultiChoiceControl_AnswerListLostFocus(object sender, EventArgs e)
		{
			// The list's lost-focus event is re-raised with this control as sender.
			if (this.AnswerListLostFocus != null)
			{
				this.AnswerListLostFocus(this, e);
			}
        }

        private void MultiChoiceControl_PreviewAnswerDrawing(object sender, PreviewAnswerDrawingEventArgs e)
		{
			// Answer drawing previews are re-raised with this control as sender.
			if (this.PreviewAnswerDrawing != null)
			{
				this.PreviewAnswerDrawing(this, e);
			}
		}

		/// <summary>
		/// Re-raises the selection with this control as sender and always returns true, ignoring
		/// any subscriber result.
		/// </summary>
		private bool MultiChoiceControl_SelectAnswer(object sender, SelectAnswerEventArgs e)
		{
			if (this.SelectAnswer != null)
			{
				this.SelectAnswer(this, e);
			}
			return true;
		}

        private void textNoItemFocused_LostFocus(object sender, RoutedEventArgs e)
        {
            // The hidden text box can take focus only right after a tile's MouseLeave enables it.
            // Once it loses focus, it stops being focusable again.
            this.textNoItemFocused.Focusable = false;
        }

        #region Move mouse functions

        /// <summary>
        /// A left click counts only when the release happens on the same tile that received the
        /// press. Otherwise only the pressed look is cleared below.
        /// </summary>
        private void wrapPanelUnitWithAnswer_MouseUp(object sender, MouseButtonEventArgs e)
        {
            switch (e.ChangedButton)
            {
                case MouseButton.Left:
                    if (e.Source == _mouseDownImage)
                    {
                        QuestionInformation question = _mouseDownImage.AlternateQuestionSource;

                        // get info link
                        if (_mouseDownImage.IsMouseOverInfoLinkImage())
                        {
                            int brandIDForInfoLink;
                            // Uses the question's brand when a question is set, and otherwise the
                            // first product-selection brand. If that brand has no data access
                            // entry, the main data access supplies the images path.
                            if (this._currentQuestion != null)
                            {
                                brandIDForInfoLink = this._currentQuestion.BrandID;
                            }
                            else
                            {
                                brandIDForInfoLink = _configInfo.AllDataAccess.FirstProductSelectionBrandID;
                            }
                            IAppDataAccess brandDataAccess;
                            if (!_configInfo.AllDataAccess.All.TryGetValue(brandIDForInfoLink, out brandDataAccess))
                            {
                                brandDataAccess = _configInfo.MainDataAccess;
                            }
                            if (_mouseDownImage.AnswerTag.InfoLinkDefinedRespectingOverrides())
                            {
                                InfoLinkViewerForm.LaunchInfoLinkViewerForm(_mouseDownImage.AnswerTag.InfoLinkURLRespectingOverrides, _configInfo.ConfiguratorAppConfig, null, _configInfo.FormIcon, brandDataAccess.ConfiguratorImagesPath, this._parentWindow);
                                // A performance record is written only when an info link was
                                // actually launched and recording is allowed.
                                if (this.CanRecordPerformanceData == true)
                                {
                                    AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(OperationType.DecInfoLink, true, ConfiguratorTypes.DEC, 1,
                                        doSendAsync: true,
                                        brandID: brandIDForInfoLink);
                                }
                            }
                        }
                        else if (question != null && !question.IsLocked)
                        {
                            _selectedBreakoutIndex = question.DiffersBreakoutIndex;
                            UpdateSelectedBreakoutQuestions(false);
                        }
                    }

                    // The pressed state is cleared after every left release, whatever its source,
                    // so a tile never stays drawn as pressed.
                    if (_mouseDownImage != null && _mouseDownImage.AlternateQuestionSource != null && !_mouseDownImage.AlternateQuestionSource.IsLocked)
                    {
                        _mouseDownImage.DisplayAsUnpressed();
                    }
                    _mouseDownImage = null;
                    break;
            }
        }

        private void wrapPanelUnitWithAnswer_MouseDown(object sender, MouseButtonEventArgs e)
        {
            switch (e.ChangedButton)
            {
                case MouseButton.Left:
                    // The source is recorded even when it is not a tile (null), so a press
                    // elsewhere cancels any pending tile click. Locked tiles are recorded but not
                    // drawn as pressed.
                    ISelectedAnswerWPF img = e.Source as ISelectedAnswerWPF;
                    _mouseDownImage = img;
                    if (img != null && _mouseDownImage.AlternateQuestionSource != null && !_mouseDownImage.AlternateQuestionSource.IsLocked)
                    {
                        img.DisplayAsPressed();
                    }
                    break;
            }
        }

        /// <summary>
        /// Handles the MouseMove event of the Source image.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="MouseEventArgs"/> instance containing the event data.</param>
        private void wrapPanelUnitWithAnswer_MouseMove(object sender, MouseEventArgs e)
        {
            if (!(e.Source is BaseAnswerControlWPF))
            {
                return;
            }

            BaseAnswerControlWPF control = (BaseAnswerControlWPF)e.Source;
            // The position is taken relative to this control so it can be compared with the stored
            // position.
            Point newMousePosition = Mouse.GetPosition(this);
            double deltaX = newMousePosition.X - _mousePosition.X;
            double deltaY = newMousePosition.Y - _mousePosition.Y;

            // Moves of one unit or less are ignored. From (10,10), a move to (11,10.5) gives
            // deltas of 1 and 0.5 and is ignored, while a move to (11.5,10) gives 1.5, updates the
            // stored position and may move focus.
            if (Math.Abs(deltaX) > 1 || Math.Abs(deltaY) > 1)
            {
                _mousePosition = newMousePosition;

                // Focus follows the pointer only onto unlocked, enabled tiles that are not already
                // focused.
                if (control.AlternateQuestionSource != null
                    && !control.AlternateQuestionSource.IsLocked
                    && control != null
                    && control.IsEnabled
                    && control != _currentlyFocusedImage)
                {
                    control.SetFocus();
                }
            }
        }

        #endregion Move mouse functions

        #region Focus functions

        /// <summary>
        /// Focus moving to anything that is not an answer control clears the focused look of the
        /// current tile.
        /// </summary>
        private void wrapPanelUnitWithAnswer_GotFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            BaseAnswerControlWPF image = e.Source as BaseAnswerControlWPF;
            if (image == null)
            {
                if (_currentlyFocusedImage != null)
                {
                    this.UnfocusImage(_currentlyFocusedImage);
                    _currentlyFocusedImage = null;
                }
                return;
            }

            // A tile wrapped in a Border scrolls its border into view instead of the tile itself.
            if (image.Parent != null && image.Parent is Border)
            {
                ((Border)image.Parent).BringIntoView();
            }
            else
            {
                image.BringIntoView();
            }

            // Focus events that return to the same tile are ignored, so it is not redrawn.
            if (_currentlyFocusedImage == image)
            {
                return;
            }
            // The previous tile is redrawn as unfocused before the field is moved to the new tile.
            if (_currentlyFocusedImage != null)
            {
                this.UnfocusImage(_currentlyFocusedImage);
            }
            _currentlyFocusedImage = image;
            _currentlyFocusedImage.DisplayAsFocused();
        }

        private void UnfocusImage(BaseAnswerControlWPF answerControl)
        {
            // Also clears the tracking field, so callers do not need to reset it.
            answerControl.DisplayAsUnfocused();
            _currentlyFocusedImage = null;
        }

        private void wrapPanelUnitWithAnswer_LostFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            // Every lost-focus event routed from the tile panel notifies the owner, even when it
            // comes from a tile other than the focused one.
            if (this.AnswerListLostFocus != null)
            {
                this.AnswerListLostFocus(this, new EventArgs());
            }

            // Only the tracked tile is redrawn as unfocused. Other sources leave the focus state
            // as it is.
            if (e.Source == _currentlyFocusedImage)
            {
                this.UnfocusImage(_currentlyFocusedImage);
                return;
            }
        }
        #endregion
    }
}
