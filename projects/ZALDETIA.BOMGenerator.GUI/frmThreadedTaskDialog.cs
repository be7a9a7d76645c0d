using System;
using System.Windows.Forms;

namespace ZALDETIA.BOMGenerator.GUI
{
    /// <summary>How fine a loading step's message is: the overall steps, each product, each assembly of a product.</summary>
    public enum StatusLevel
    {
        Information,
        Verbose,
        Detailed,
    }

    /// <summary>How fine the messages a task dialog shows are: the overall steps, down to products, down to assemblies.</summary>
    public enum TaskDialogDetail
    {
        Summary,
        Product,
        Assembly,
    }

    /// <summary>
    /// The progress dialog a form shows while a worker thread loads its data (frmGridView): the
    /// worker reports each step, the dialog shows those as fine as its DetailLevel, and the
    /// worker closes it when done. Its calls may come from any thread.
    /// </summary>
    public class frmThreadedTaskDialog : Form
    {
        private readonly Label lblStatus = new Label { Dock = DockStyle.Top, Height = 40 };
        private readonly ProgressBar pbProgress = new ProgressBar { Dock = DockStyle.Top };

        public frmThreadedTaskDialog()
        {
            Text = "Loading";
            Width = 420;
            Height = 120;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(pbProgress);
            Controls.Add(lblStatus);
        }

        public TaskDialogDetail DetailLevel { get; set; }

        public void UpdateStatus(int minimum, int maximum, int value, string text, StatusLevel level)
        {
            if ((int)level > (int)DetailLevel)
            {
                return;
            }
            OnUIThread(() =>
            {
                pbProgress.Minimum = minimum;
                pbProgress.Maximum = Math.Max(minimum, maximum);
                pbProgress.Value = Math.Max(minimum, Math.Min(value, pbProgress.Maximum));
                lblStatus.Text = text;
            });
        }

        public void CloseTaskDialog()
        {
            OnUIThread(Close);
        }

        private void OnUIThread(Action action)
        {
            if (IsDisposed)
            {
                return;
            }
            if (InvokeRequired)
            {
                Invoke(action);
            }
            else
            {
                action();
            }
        }
    }
}
