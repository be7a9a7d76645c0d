using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using WeltaRia.BusinessLogic;

namespace WeltaRia.UI
{
    using Image = System.Windows.Controls.Image;

    /// <summary>Hands a decoded image to a tile on its own thread (ProductTreeAndImagesControl's background image load).</summary>
    public delegate void SetImageDelegate(BitmapImage Image);

    /// <summary>
    /// Written from ProductTreeAndImagesControl's calls: one entry of the images area (WPF), a window set, quick code or tree
    /// node (its IProductTreeImage in Tag) shown as a picture with its name under it. Its looks follow the images
    /// area: focused, pressed, unfocused. When focused, a window set can show up to 11 number-wide buttons, labelled
    /// 1 to 10 and O (keys 1-9, 0 and O), each answering the window set's main layout question; a context menu offers
    /// Select and Parts where the images area allows them. Its parts are drawn inside the tile's own border and take no
    /// mouse or focus, so the images area's mouse and focus events come from the tile itself.
    /// </summary>
    public class ProductTreeImage : UserControl
    {
        public delegate void NumberWideSelectedHandler(ProductTreeImage Source, Answer Answer);

        /// <summary>A number-wide button was clicked, or chosen by its key.</summary>
        public event NumberWideSelectedHandler NumberWideSelected;
        /// <summary>Select was chosen from the context menu.</summary>
        public event RoutedEventHandler ImageSelected;
        /// <summary>Parts was chosen from the context menu.</summary>
        public event RoutedEventHandler PartsSelected;

        private const string LastNumberWideLabel = "O";
        private readonly Image m_oImage = new Image { Width = 120, Height = 100, Stretch = Stretch.Uniform, IsHitTestVisible = false };
        private readonly WrapPanel m_oNumberWidePanel = new WrapPanel { HorizontalAlignment = HorizontalAlignment.Center, Visibility = Visibility.Collapsed };
        private readonly List<KeyValuePair<string, Answer>> m_oNumberWideAnswers = new List<KeyValuePair<string, Answer>>();
        private bool m_bFocused;

        public ProductTreeImage(IProductTreeImage ImageObject, string WindowsetValue, bool PartsVisible, bool SelectVisible)
        {
            Tag = ImageObject;
            Focusable = true;
            Width = 136;
            Margin = new Thickness(4);
            Padding = new Thickness(4);
            BorderThickness = new Thickness(2);
            DisplayAsUnfocused();

            QuickCodeInTree oQuickCode = ImageObject as QuickCodeInTree;
            string sLabel = WindowsetValue ?? (oQuickCode != null ? oQuickCode.QuickCode.ProductTreeDisplayName ?? oQuickCode.QuickCode.Code : ImageObject.ToString());
            StackPanel oPanel = new StackPanel();
            oPanel.Children.Add(m_oImage);
            oPanel.Children.Add(new TextBlock { Text = sLabel, TextWrapping = TextWrapping.Wrap, TextAlignment = TextAlignment.Center, IsHitTestVisible = false });
            oPanel.Children.Add(m_oNumberWidePanel);
            // Moving over the buttons stays the tile's own business: the images area casts each move's source to a tile.
            m_oNumberWidePanel.MouseMove += (sender, e) => e.Handled = true;
            Content = oPanel;

            if (PartsVisible || SelectVisible)
            {
                ContextMenu = new ContextMenu();
                if (SelectVisible)
                {
                    MenuItem oSelect = new MenuItem { Header = "Select" };
                    oSelect.Click += (sender, e) => ImageSelected?.Invoke(this, e);
                    ContextMenu.Items.Add(oSelect);
                }
                if (PartsVisible)
                {
                    MenuItem oParts = new MenuItem { Header = "Parts" };
                    oParts.Click += (sender, e) => PartsSelected?.Invoke(this, e);
                    ContextMenu.Items.Add(oParts);
                }
            }
        }

        /// <summary>The window set loaded for the number-wide buttons (null until loaded, or when there is none).</summary>
        public AWindowset WindowSetForNumberWideDisplay { get; set; }
        public bool StartedLoadingWindowSet { get; set; }
        public bool FinishedLoadingWindowSet { get; set; }
        /// <summary>The number-wide buttons are known (shown, or there are none), so focusing again only redisplays them.</summary>
        public bool NumberWideButtonsComputed { get; set; }

        /// <summary>The one number-wide answer when exactly one is offered, which choosing the image then answers; else null.</summary>
        public Answer NumberWideAnswerIfOnlyOnePresent
        {
            get { return m_oNumberWideAnswers.Count == 1 ? m_oNumberWideAnswers[0].Value : null; }
        }

        public void SetImage(BitmapImage Image)
        {
            m_oImage.Source = Image;
        }

        public void SetFocus()
        {
            Focus();
        }

        public void DisplayAsFocused()
        {
            m_bFocused = true;
            BorderBrush = SystemColors.HighlightBrush;
            Background = SystemColors.ControlLightBrush;
        }

        /// <summary>Unfocused look; the number-wide buttons are hidden until the image is focused again.</summary>
        public void DisplayAsUnfocused()
        {
            m_bFocused = false;
            BorderBrush = Brushes.Transparent;
            Background = Brushes.Transparent;
            m_oNumberWidePanel.Visibility = Visibility.Collapsed;
        }

        public void DisplayAsPressed()
        {
            Background = SystemColors.ControlDarkBrush;
        }

        public void DisplayAsUnpressed()
        {
            Background = m_bFocused ? SystemColors.ControlLightBrush : Brushes.Transparent;
        }

        /// <summary>
        /// Show the number-wide buttons: one for each answer given (the unfilled slots are null), labelled by its place;
        /// null shows the buttons made before.
        /// </summary>
        public void DisplayNumberWideAnswers(Answer[] Answers)
        {
            if (Answers != null)
            {
                m_oNumberWideAnswers.Clear();
                m_oNumberWidePanel.Children.Clear();
                for (int i = 0; i < Answers.Length; i++)
                {
                    Answer oAnswer = Answers[i];
                    if (oAnswer == null)
                    {
                        continue;
                    }
                    string sLabel = i < 10 ? (i + 1).ToString() : LastNumberWideLabel;
                    m_oNumberWideAnswers.Add(new KeyValuePair<string, Answer>(sLabel, oAnswer));
                    Button oButton = new Button { Content = sLabel, ToolTip = oAnswer.DisplayName, MinWidth = 22, Margin = new Thickness(1), Focusable = false };
                    oButton.Click += (sender, e) => NumberWideSelected?.Invoke(this, oAnswer);
                    m_oNumberWidePanel.Children.Add(oButton);
                }
                NumberWideButtonsComputed = true;
            }
            m_oNumberWidePanel.Visibility = m_oNumberWideAnswers.Count > 0 ? Visibility.Visible : Visibility.Collapsed;
        }

        /// <summary>Choose the number-wide button of that label (null: the last, O); false when the image shows none such.</summary>
        public bool SelectNumberWideFromKeyboard(string NumberWideButtonLabel)
        {
            if (m_oNumberWidePanel.Visibility != Visibility.Visible)
            {
                return false;
            }
            string sLabel = NumberWideButtonLabel ?? LastNumberWideLabel;
            foreach (KeyValuePair<string, Answer> oPair in m_oNumberWideAnswers)
            {
                if (oPair.Key == sLabel)
                {
                    NumberWideSelected?.Invoke(this, oPair.Value);
                    return true;
                }
            }
            return false;
        }

        /// <summary>Call Handler once, with this image as its sender, after the next layout pass (WPF's LayoutUpdated has no sender).</summary>
        public void SubscribeToLayoutUpdated(EventHandler Handler)
        {
            EventHandler oOnce = null;
            oOnce = (sender, e) =>
            {
                LayoutUpdated -= oOnce;
                Handler(this, e);
            };
            LayoutUpdated += oOnce;
        }
    }
}
