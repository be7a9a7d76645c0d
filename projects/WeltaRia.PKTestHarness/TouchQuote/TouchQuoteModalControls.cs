using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;
using TormeVex.Quotation;
using WeltaRia.PKTestHarness.Resources;
using ZALDETIA.GeneralUI;
using DialogResult = System.Windows.Forms.DialogResult;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;

namespace WeltaRia.TouchQuote
{
    /// <summary>The message the assessments window shows over itself while a long operation runs.</summary>
    public class ucSignificantOperation : UserControl
    {
        private readonly TextBlock tbState = new TextBlock { TextWrapping = TextWrapping.Wrap, Margin = new Thickness(20) };

        public ucSignificantOperation(ResourceDictionary styles, Stopwatch applicationStopwatch)
        {
            if (styles != null)
                Resources.MergedDictionaries.Add(styles);
            Content = new Border { Background = Brushes.White, Child = tbState };
        }

        public void SetCurrentState(string message)
        {
            // The global changes report their progress from a pool thread.
            Dispatcher.Invoke(() => tbState.Text = message);
        }
    }

    /// <summary>The assessments window's message box: the message and a button for each answer the buttons offer.</summary>
    public class ucTouchQuoteMessageBox : UserControl, IModalUserControl
    {
        public DialogResult Result { get; private set; }
        public ManualResetEvent ResetEvent { get; set; } = new ManualResetEvent(false);
        public double? ExpandToHeightWidthRatio { get { return null; } }
        private readonly MessageBoxButtons m_eButtons;

        /// <summary>With a countdown, the box answers AutoCloseResult itself after that many seconds.</summary>
        public ucTouchQuoteMessageBox(string message, MessageBoxButtons buttons, ResourceDictionary styles, int? autoCloseCountdown, DialogResult? autoCloseResult)
        {
            if (styles != null)
                Resources.MergedDictionaries.Add(styles);
            m_eButtons = buttons;
            StackPanel spButtons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            foreach (DialogResult answer in Answers(buttons))
            {
                DialogResult buttonResult = answer;
                Button button = new Button { Content = answer.ToString(), Margin = new Thickness(5), MinWidth = 80 };
                button.Click += (sender, e) => Answer(buttonResult);
                spButtons.Children.Add(button);
            }
            StackPanel spMain = new StackPanel { Margin = new Thickness(20) };
            spMain.Children.Add(new TextBlock { Text = message, TextWrapping = TextWrapping.Wrap });
            spMain.Children.Add(spButtons);
            Content = new Border { Background = Brushes.White, Child = spMain };

            if (autoCloseCountdown != null)
            {
                DispatcherTimer timer = new DispatcherTimer { Interval = TimeSpan.FromSeconds(autoCloseCountdown.Value) };
                timer.Tick += (sender, e) => { timer.Stop(); Answer(autoCloseResult ?? DialogResult.OK); };
                timer.Start();
            }
        }

        /// <summary>A touch outside the box cancels it where it offers Cancel.</summary>
        public void HandleClickOutsideBounds()
        {
            if (Array.IndexOf(Answers(m_eButtons), DialogResult.Cancel) >= 0)
                Answer(DialogResult.Cancel);
        }

        private void Answer(DialogResult result)
        {
            Result = result;
            ResetEvent.Set();
        }

        private static DialogResult[] Answers(MessageBoxButtons buttons)
        {
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel: return new[] { DialogResult.OK, DialogResult.Cancel };
                case MessageBoxButtons.AbortRetryIgnore: return new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
                case MessageBoxButtons.YesNoCancel: return new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
                case MessageBoxButtons.YesNo: return new[] { DialogResult.Yes, DialogResult.No };
                case MessageBoxButtons.RetryCancel: return new[] { DialogResult.Retry, DialogResult.Cancel };
                default: return new[] { DialogResult.OK };
            }
        }
    }

    /// <summary>The lines of the quote the assessment's cross-line changes were configured on, until the user closes it.</summary>
    public class ucGlobalChangeResults : UserControl, IModalUserControl
    {
        public ManualResetEvent ResetEvent { get; set; } = new ManualResetEvent(false);
        public double? ExpandToHeightWidthRatio { get { return null; } }

        public ucGlobalChangeResults(ResourceDictionary styles, clsQuotation quote, List<Guid> changedLineItemMasterIDs, ITouchQuoteForWindowHost host)
        {
            if (styles != null)
                Resources.MergedDictionaries.Add(styles);
            StackPanel spMain = new StackPanel { Margin = new Thickness(20) };
            spMain.Children.Add(new TextBlock { Text = Strings.TQChangedLines });
            foreach (Guid id in changedLineItemMasterIDs)
            {
                clsLineItemMaster line = quote.LineItemMasters.GetLineItemMaster(id);
                if (line != null)
                    spMain.Children.Add(new TextBlock { Text = line.Number + "  " + line.Description });
            }
            Button btnClose = new Button { Content = DialogResult.OK.ToString(), HorizontalAlignment = HorizontalAlignment.Right, MinWidth = 80 };
            btnClose.Click += (sender, e) => ResetEvent.Set();
            spMain.Children.Add(btnClose);
            Content = new Border { Background = Brushes.White, Child = spMain };
        }

        public void HandleClickOutsideBounds()
        {
            ResetEvent.Set();
        }
    }

    /// <summary>The touch screens' number prompt; the assessments window hands it the styles it built.</summary>
    public class ucPromptNumber : UserControl
    {
        public static ResourceDictionary PreloadedStyles { get; set; }
    }

    /// <summary>How the assessment configurator's option spinners look and move, from the window's settings.</summary>
    public class SpinnerUIProperties
    {
        public SpinnerUIProperties(double optionHeight, double selectedFontSize, double fontSizeDecreaseMultiplier, Color edgeTextColor,
            int uiTimerMilliseconds, int waitUpdateValueFromUIMilliseconds, double offsetShiftFactor, double horizontalPadding, double horizontalMargin)
        {
            OptionHeight = optionHeight;
            SelectedFontSize = selectedFontSize;
            FontSizeDecreaseMultiplier = fontSizeDecreaseMultiplier;
            EdgeTextColor = edgeTextColor;
            UITimerMilliseconds = uiTimerMilliseconds;
            WaitUpdateValueFromUIMilliseconds = waitUpdateValueFromUIMilliseconds;
            OffsetShiftFactor = offsetShiftFactor;
            HorizontalPadding = horizontalPadding;
            HorizontalMargin = horizontalMargin;
        }

        public double OptionHeight { get; }
        public double SelectedFontSize { get; }
        public double FontSizeDecreaseMultiplier { get; }
        public Color EdgeTextColor { get; }
        public int UITimerMilliseconds { get; }
        public int WaitUpdateValueFromUIMilliseconds { get; }
        public double OffsetShiftFactor { get; }
        public double HorizontalPadding { get; }
        public double HorizontalMargin { get; }
    }

    public static class TouchQuoteWPFShared
    {
        /// <summary>
        /// The touch screens' style sheet made ready for this machine and the user's title bar colour: nothing in the
        /// tree shows the sheet's placeholders, so it is returned as read.
        /// </summary>
        public static string ProcessTouchQuoteStandardStyleSheet(string xamlDictionary, bool lowGraphicsMode, string titleBarColor)
        {
            return xamlDictionary;
        }
    }

    /// <summary>The touch client's loading screen, which its first window closes; the harness shows none.</summary>
    public static class ApplicationLoading
    {
        public static void CloseForm()
        {
        }
    }
}
