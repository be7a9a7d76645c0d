/*
 * Builds the WPF controls that show one step question and take its answer. StepsQuestionWrapper
 * holds the question text, an optional button to switch the differs breakout, and the answer
 * controls added to it. Each answer control (tiles, free text, drop down or radio buttons) raises
 * SelectAnswer. That delegate returns a bool, and only a true reply marks the clicked tile
 * selected or raises UpdateDrawingClicked. StepsQuestionMultichoiceControl gets its tiles from
 * RefreshQuestionAnswers, which first removes the previous tiles and their handlers and then
 * replaces the question it reports.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;

namespace WeltaRia.DECGraphic.Steps.Questions
{
    /// <summary>A step's question: its text, a button to break it out by unit (or back), and the control that answers it.</summary>
    public class StepsQuestionWrapper : UserControl
    {
        private readonly StackPanel _panel = new StackPanel();
        private readonly List<UIElement> _children = new List<UIElement>();

        public event DiffersClickedEventHandler DiffersClicked;
        public event UpdateDrawingClickedEventHandler UpdateDrawing;

        public StepsQuestionWrapper(QuestionInformation question, bool canBreakOut)
        {
            Question = question;
            var header = new DockPanel();
            if (canBreakOut)
            {
                // The label follows the question's current state: "Same for all" when breakout
                // questions already exist, "Differs" otherwise. A click only raises DiffersClicked
                // and leaves the switch to the subscriber.
                var differs = new Button { Content = question.HasDiffersBreakoutQuestions ? "Same for all" : "Differs", Margin = new Thickness(4, 0, 0, 0) };
                differs.Click += (s, e) => DiffersClicked?.Invoke(this, EventArgs.Empty);
                // The button is docked right and added before the text block, so the text, as the
                // DockPanel's last child, fills the remaining width.
                DockPanel.SetDock(differs, Dock.Right);
                header.Children.Add(differs);
            }

            header.Children.Add(new TextBlock { Text = question.QuestionText, FontWeight = FontWeights.Bold });
            _panel.Children.Add(header);
            Content = _panel;
        }

        public QuestionInformation Question { get; private set; }

        /// <summary>Whether the question is the one the user works on.</summary>
        public bool IsSelected
        {
            // Selection is kept in the border itself: a left border wider than 0 reads as
            // selected. Any other code that sets BorderThickness therefore also changes
            // IsSelected.
            get { return BorderThickness.Left > 0; }
            set { BorderThickness = new Thickness(value ? 2 : 0); BorderBrush = SystemColors.HighlightBrush; }
        }

        public void AddChildControl(UIElement child)
        {
            // Each child goes into both the panel and _children. GetChildControls returns this
            // same list, so changing it does not change what the panel shows.
            _children.Add(child);
            _panel.Children.Add(child);
        }

        public List<UIElement> GetChildControls()
        {
            return _children;
        }
    }

    /// <summary>A question answered by a list of answer tiles.</summary>
    public class StepsQuestionMultichoiceControl : UserControl
    {
        private readonly WrapPanel _answers = new WrapPanel();
        private readonly CombinedProductSelectionAndDECConfiguration _configInfo;
        private QuestionInformation _question;
        private System.Windows.Forms.ImageList _staticImages;
        private string _imagesFolderPath = string.Empty;
        private string _imagesLocalizedFolderPath = string.Empty;

        public event SelectAnswerEventHandler SelectAnswer;
        public event AnswerListLostFocusEventHandler AnswerListLostFocus;
        public event PreviewAnswerDrawingEventHandler PreviewAnswerDrawing;
        public event QuoteClonedEventHandler QuoteCloned;

        public StepsQuestionMultichoiceControl(QuestionSectionInformation productSelectionSection, CombinedProductSelectionAndDECConfiguration configInfo,
            QuestionInformation question, NumericDisplayParameters numericDisplayParameters, ProductTreeInfo productTree, ComputedSizeInformation size,
            bool showCaptions, bool smallIcons, Collection<ResourceDictionary> dictionaries, Window parentWindow)
        {
            _configInfo = configInfo;
            _question = question;
            // A null collection counts as empty. Each dictionary is merged into this control's
            // resources, so its entries resolve for the tiles placed inside.
            foreach (var dictionary in dictionaries ?? new Collection<ResourceDictionary>())
            {
                Resources.MergedDictionaries.Add(dictionary);
            }

            // LostFocus is a bubbling routed event, so it also arrives here when a tile inside the
            // panel loses focus.
            _answers.LostFocus += (s, e) => AnswerListLostFocus?.Invoke(this, EventArgs.Empty);
            Content = _answers;
        }

        /// <summary>Shows the question's answer tiles (loading their images the first time), each selecting its answer when clicked.</summary>
        public void RefreshQuestionAnswers(QuestionInformation question, List<BaseAnswerControlWPF> answers, bool loadImages, clsQuotation clonedQuote,
            CustomerPricingOutput currentCustomerPricing, DimensionList tipToTipDimensionList, WindowGroupCloneSnapshot windowGroupCloneSnapshot,
            IAppDataAccess clonedDataAccess, bool doPriceDiffs, List<Guid> selectedImageIDs, List<QuestionSectionInformation> questionSections)
        {
            // The old tiles' handlers come off first. If the same tile were passed in again
            // without this step, it would gain a second subscription and raise SelectAnswer twice
            // per click.
            RemoveAnswers();
            _question = question;
            if (loadImages)
            {
                // The image list and both folder paths are passed by ref into fields, so whatever
                // this call leaves in them carries over to later refreshes.
                ConfigurationHelper.LoadImageBackground(null, answers, question.BrandID, null, _configInfo, ref _staticImages, ref _imagesFolderPath,
                    ref _imagesLocalizedFolderPath, false);
            }

            foreach (var answer in answers)
            {
                // Each tile shares the two handlers below, which find the tile through sender.
                answer.MouseLeftButtonUp += Answer_MouseLeftButtonUp;
                answer.MouseEnter += Answer_MouseEnter;
                _answers.Children.Add(answer);
            }
        }

        /// <summary>Takes the tiles out, and their handlers off.</summary>
        public void RemoveAnswers()
        {
            // OfType skips any child that is not an answer tile.
            foreach (BaseAnswerControlWPF answer in _answers.Children.OfType<BaseAnswerControlWPF>())
            {
                answer.MouseLeftButtonUp -= Answer_MouseLeftButtonUp;
                answer.MouseEnter -= Answer_MouseEnter;
            }

            _answers.Children.Clear();
        }

        private void Answer_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            var answer = (BaseAnswerControlWPF)sender;
            // When no handler is attached or the reply is false, the selection stays as it was.
            // With several subscribers, only the last one's reply counts, as with any multicast
            // delegate that returns a value. On true, the clicked tile becomes the only one
            // selected: with tiles A, B and C and a click on B, B becomes selected and A and C
            // become unselected.
            if (SelectAnswer != null && SelectAnswer(this, new SelectAnswerEventArgs(_question, answer.AnswerTag, null)))
            {
                foreach (BaseAnswerControlWPF other in _answers.Children.OfType<BaseAnswerControlWPF>())
                {
                    other.Selected = other == answer;
                }
            }
        }

        private void Answer_MouseEnter(object sender, MouseEventArgs e)
        {
            PreviewAnswerDrawing?.Invoke(this, new PreviewAnswerDrawingEventArgs(_question, ((BaseAnswerControlWPF)sender).AnswerTag));
        }
    }

    /// <summary>A question answered by typing a value: Enter applies it.</summary>
    public class StepsQuestionFreeText : UserControl
    {
        private readonly QuestionInformation _question;
        private readonly TextBox _text = new TextBox();

        public event SelectAnswerEventHandler SelectAnswer;
        public event UpdateDrawingClickedEventHandler UpdateDrawingClicked;

        public StepsQuestionFreeText(QuestionInformation question)
        {
            _question = question;
            // A question without a Question object starts with an empty box.
            _text.Text = question.Question != null ? question.Question.CurrentStringValue : string.Empty;
            _text.KeyDown += (s, e) =>
            {
                // Only Enter submits the text. It goes as AnswerText with a null Answer, and the
                // drawing is updated only when the handler accepts it.
                if (e.Key == Key.Enter && SelectAnswer != null && SelectAnswer(this, new SelectAnswerEventArgs(_question, null, _text.Text)))
                {
                    UpdateDrawingClicked?.Invoke(this, EventArgs.Empty);
                }
            };
            Content = _text;
        }
    }

    /// <summary>A question answered by choosing from a drop down list.</summary>
    public class StepsQuestionDropDown : UserControl
    {
        private readonly QuestionInformation _question;

        public event SelectAnswerEventHandler SelectAnswer;
        public event UpdateDrawingClickedEventHandler UpdateDrawingClicked;

        public StepsQuestionDropDown(QuestionInformation question, IEnumerable<AnswerTag> answers, AnswerTag selected)
        {
            _question = question;
            // The answers are copied into a list. SelectedItem is set in the initializer before
            // the handler is attached, so the first selection raises nothing.
            var list = new ComboBox { DisplayMemberPath = "AnswerText", ItemsSource = answers.ToList(), SelectedItem = selected };
            list.SelectionChanged += (s, e) =>
            {
                var answer = list.SelectedItem as AnswerTag;
                // The check is always against the answer passed in. Choosing that answer, even
                // after another one, raises nothing, and neither does clearing the selection.
                if (answer != null && answer != selected && SelectAnswer != null && SelectAnswer(this, new SelectAnswerEventArgs(_question, answer, null)))
                {
                    UpdateDrawingClicked?.Invoke(this, EventArgs.Empty);
                }
            };
            Content = list;
        }
    }

    /// <summary>A question answered by choosing one of its answers' radio buttons.</summary>
    public class StepsQuestionRadioButtons : UserControl
    {
        private readonly QuestionInformation _question;

        public event SelectAnswerEventHandler SelectAnswer;
        public event UpdateDrawingClickedEventHandler UpdateDrawingClicked;

        public StepsQuestionRadioButtons(QuestionInformation question, IEnumerable<AnswerTag> answers, AnswerTag selected)
        {
            _question = question;
            var panel = new StackPanel { Orientation = Orientation.Horizontal };
            foreach (var answer in answers)
            {
                // IsChecked is set before Checked is subscribed, so the first check raises
                // nothing. The buttons share a parent panel, so they act as one group, and only
                // the newly checked button reports.
                var button = new RadioButton { Content = answer.AnswerText, IsChecked = answer == selected, Tag = answer, Margin = new Thickness(0, 0, 8, 0) };
                button.Checked += (s, e) =>
                {
                    // Each button's own Tag carries its answer. Checking the second of three
                    // answers sends that second AnswerTag, with a null AnswerText.
                    if (SelectAnswer != null && SelectAnswer(this, new SelectAnswerEventArgs(_question, (AnswerTag)button.Tag, null)))
                    {
                        UpdateDrawingClicked?.Invoke(this, EventArgs.Empty);
                    }
                };
                panel.Children.Add(button);
            }

            Content = panel;
        }
    }
}
