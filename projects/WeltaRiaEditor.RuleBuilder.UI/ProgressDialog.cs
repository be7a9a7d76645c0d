using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// The rule view's progress dialog (no project holds it): in dialog mode, ShowDialog runs the work
    /// handler on a background worker while the text and a progress bar show, the cancel button
    /// asks the worker to stop; the dialog ends true with the worker's result, or false with its
    /// error when it failed or was cancelled.
    /// </summary>
    public class ProgressDialog : System.Windows.Window
    {
        private readonly TextBlock m_oText = new TextBlock { TextWrapping = TextWrapping.Wrap, Margin = new Thickness(10) };
        private readonly ProgressBar m_oProgressBar = new ProgressBar { Height = 18, Margin = new Thickness(10, 0, 10, 10), IsIndeterminate = true };
        private readonly Button m_oCancelButton = new Button { Content = "Cancel", Width = 80, Margin = new Thickness(10), HorizontalAlignment = HorizontalAlignment.Right };
        private BackgroundWorker m_oWorker;

        public ProgressDialog()
        {
            Width = 360;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;
            StackPanel panel = new StackPanel();
            panel.Children.Add(m_oText);
            panel.Children.Add(m_oProgressBar);
            panel.Children.Add(m_oCancelButton);
            Content = panel;
            m_oCancelButton.Click += (sender, e) => m_oWorker?.CancelAsync();
            Loaded += (sender, e) => StartWork();
        }

        public string DialogText
        {
            get { return m_oText.Text; }
            set { m_oText.Text = value; }
        }

        public bool ShowProgressBar
        {
            get { return m_oProgressBar.Visibility == Visibility.Visible; }
            set { m_oProgressBar.Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
        }

        public bool ShowCancelButton
        {
            get { return m_oCancelButton.Visibility == Visibility.Visible; }
            set { m_oCancelButton.Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
        }

        /// <summary>When set, showing the dialog runs DialogModeWorkHandler.</summary>
        public bool RunInDialogMode { get; set; }

        public DoWorkEventHandler DialogModeWorkHandler { get; set; }

        /// <summary>The argument the work handler is handed.</summary>
        public object DialogModeArgument { get; set; }

        /// <summary>The work's result when it ended.</summary>
        public object Result { get; private set; }

        /// <summary>The exception the work failed with.</summary>
        public Exception Error { get; private set; }

        private void StartWork()
        {
            if (!RunInDialogMode || DialogModeWorkHandler == null)
            {
                return;
            }
            m_oWorker = new BackgroundWorker { WorkerSupportsCancellation = true, WorkerReportsProgress = true };
            m_oWorker.DoWork += DialogModeWorkHandler;
            m_oWorker.ProgressChanged += (sender, e) =>
            {
                m_oProgressBar.IsIndeterminate = false;
                m_oProgressBar.Value = e.ProgressPercentage;
                if (e.UserState is string)
                {
                    DialogText = (string)e.UserState;
                }
            };
            m_oWorker.RunWorkerCompleted += (sender, e) =>
            {
                Error = e.Error;
                if (e.Error == null && !e.Cancelled)
                {
                    Result = e.Result;
                }
                DialogResult = e.Error == null && !e.Cancelled;
            };
            m_oWorker.RunWorkerAsync(DialogModeArgument);
        }
    }
}
