using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using WeltaRia.BusinessLogic;
using WeltaRia.DECGraphic.Steps;

namespace WeltaRia.DECGraphic
{
    /// <summary>The icons an answer tile can carry.</summary>
    public enum ImageTypes
    {
        HardStop,
    }

    /// <summary>An answer tile the user presses: its answer, and the question it stands for when it is not its answer's own.</summary>
    public interface ISelectedAnswerWPF
    {
        AnswerTag AnswerTag { get; }
        QuestionInformation AlternateQuestionSource { get; set; }
        void DisplayAsPressed();
        void DisplayAsUnpressed();
        bool IsMouseOverInfoLinkImage();
    }

    /// <summary>
    /// An answer tile of the DEC graphic steps: a bordered caption over the answer's image, drawn
    /// pressed, focused or selected, with an info link mark when the answer has a link.
    /// </summary>
    public class BaseAnswerControlWPF : UserControl, ISelectedAnswerWPF
    {
        protected readonly Border Frame = new Border { BorderThickness = new Thickness(2), Padding = new Thickness(2) };
        protected readonly StackPanel Stack = new StackPanel();
        protected readonly TextBlock Caption = new TextBlock { TextWrapping = TextWrapping.Wrap, TextAlignment = TextAlignment.Center };
        protected readonly TextBlock InfoLink = new TextBlock { Text = "i", HorizontalAlignment = HorizontalAlignment.Right, Visibility = Visibility.Collapsed };
        private bool _selected;
        private bool _focused;

        public BaseAnswerControlWPF(AnswerTag answerTag)
        {
            AnswerTag = answerTag;
            Focusable = true;
            Caption.Text = answerTag == null ? string.Empty : answerTag.AnswerText;
            if (answerTag != null && answerTag.InfoLinkDefinedRespectingOverrides())
            {
                InfoLink.Visibility = Visibility.Visible;
            }

            Stack.Children.Add(InfoLink);
            Stack.Children.Add(Caption);
            Frame.Child = Stack;
            Content = Frame;
            DisplayAsUnpressed();
        }

        public AnswerTag AnswerTag { get; private set; }
        public QuestionInformation AlternateQuestionSource { get; set; }

        /// <summary>A selected tile keeps its highlight until another is selected.</summary>
        public bool Selected
        {
            get { return _selected; }
            set { _selected = value; Redraw(); }
        }

        public void DisplayAsPressed()
        {
            Frame.Background = SystemColors.ControlDarkBrush;
        }

        public void DisplayAsUnpressed()
        {
            Frame.Background = Brushes.Transparent;
        }

        public void DisplayAsFocused()
        {
            _focused = true;
            Redraw();
        }

        public void DisplayAsUnfocused()
        {
            _focused = false;
            Redraw();
        }

        public void SetFocus()
        {
            Focus();
        }

        public bool IsMouseOverInfoLinkImage()
        {
            return InfoLink.Visibility == Visibility.Visible && InfoLink.IsMouseOver;
        }

        /// <summary>Shows the image as the tile's background, under the frame that is drawn pressed.</summary>
        public void SetBackgroundImage(ImageSource image)
        {
            Background = new ImageBrush(image) { Stretch = Stretch.Uniform };
        }

        private void Redraw()
        {
            Frame.BorderBrush = _selected ? SystemColors.HighlightBrush : _focused ? SystemColors.HotTrackBrush : Brushes.Transparent;
        }
    }

    /// <summary>An answer tile of a question's answer list, or a unit's tile in a differs question.</summary>
    public class AnswerControlWPF : BaseAnswerControlWPF
    {
        private readonly CombinedProductSelectionAndDECConfiguration _configInfo;
        private readonly bool _showCaption;
        private readonly bool _unitSelection;
        private readonly QuestionInformation _question;
        private readonly AnswerPredictionParameters _pricing;
        private readonly QuoteClonedEventHandler _quoteCloned;

        public AnswerControlWPF(CombinedProductSelectionAndDECConfiguration configInfo, bool showCaption, bool unitSelection, AnswerTag answerTag,
            QuestionInformation question, AnswerPredictionParameters pricing, QuoteClonedEventHandler quoteCloned)
            : base(answerTag)
        {
            _configInfo = configInfo;
            _showCaption = showCaption;
            _unitSelection = unitSelection;
            _question = question;
            _pricing = pricing;
            _quoteCloned = quoteCloned;
            Caption.Visibility = showCaption || answerTag == null ? Visibility.Visible : Visibility.Collapsed;
        }

        /// <summary>The question the tile answers.</summary>
        public QuestionInformation Question { get { return _question; } }

        /// <summary>A new tile of the same answer, for another panel.</summary>
        public AnswerControlWPF Clone()
        {
            return new AnswerControlWPF(_configInfo, _showCaption, _unitSelection, AnswerTag, _question, _pricing, _quoteCloned);
        }

        /// <summary>Sizes the tile square, or with room for its caption when it is not small.</summary>
        public void SetOverallSize(int size, bool withCaption)
        {
            Width = size;
            Height = withCaption ? size + 20 : size;
        }

        /// <summary>Names the unit the tile stands for (its marker) above its caption.</summary>
        public void SetUnitDescriptor(string descriptor)
        {
            Caption.Text = string.IsNullOrEmpty(Caption.Text) ? descriptor : descriptor + " " + Caption.Text;
            Caption.Visibility = Visibility.Visible;
        }

        /// <summary>Takes the unit selection tiles' style from the dictionaries, where one is named so.</summary>
        public void ApplyDictionaryStylesForUnitSelectionAnswer(Collection<ResourceDictionary> dictionaries)
        {
            foreach (var dictionary in dictionaries)
            {
                if (dictionary.Contains("UnitSelectionAnswerStyle"))
                {
                    Style = (Style)dictionary["UnitSelectionAnswerStyle"];
                }
            }
        }

        /// <summary>Once shown, the tile fits the width its panel has.</summary>
        public void AfterAddedToUI(ComputedSizeInformation size)
        {
            if (size != null && size.Width > 0 && Width > size.Width)
            {
                Width = size.Width;
            }
        }

        /// <summary>Adds the icon's mark to the tile (a hard stop: a red caption, as the frame shows selection and focus), with its tool tip.</summary>
        public void AddIcon(ImageTypes imageType, string toolTip)
        {
            if (imageType == ImageTypes.HardStop)
            {
                Caption.Foreground = Brushes.Red;
            }

            ToolTip = toolTip;
        }
    }
}
