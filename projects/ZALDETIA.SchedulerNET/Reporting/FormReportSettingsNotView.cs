/*
 * Edits a report's print settings in place through the IActiveReport it is handed. The constructor
 * shows the report's printer, default-printer flag and quantity, and choosing a printer refills
 * the paper sizes from that printer's own settings. Only the OK click writes anything back; the
 * caller then reads the same report object, and takes the paper size and landscape choice from the
 * form.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Asks the printer a report prints on: the default printer or a chosen one, the number of
    /// copies, the paper size and orientation; OK writes the printer and copies into the report
    /// (IActiveReport) and keeps the paper size chosen (PrinterPaperSize, null when none).
    /// </summary>
    public class FormReportSettingsNotView : Form
    {
        private readonly CheckBox chkDefaultPrinter = new CheckBox { Text = "Use the default printer", Location = new Point(12, 12), AutoSize = true };
        private readonly ComboBox cboPrinter = new ComboBox { Location = new Point(12, 40), Width = 300, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly NumericUpDown numQuantity = new NumericUpDown { Location = new Point(12, 72), Minimum = 1, Maximum = 999 };
        private readonly ComboBox cboPaperSize = new ComboBox { Location = new Point(12, 104), Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly CheckBox chkLandscape = new CheckBox { Text = "Landscape", Location = new Point(222, 104), AutoSize = true };

        public FormReportSettingsNotView(SchedulerConfiguration Config, IActiveReport Report)
        {
            IActiveReport = Report;
            Text = "Print " + Report.Name;
            Size = new Size(340, 212);
            StartPosition = FormStartPosition.CenterParent;
            foreach (string printer in PrinterSettings.InstalledPrinters)
                cboPrinter.Items.Add(printer);
            // This is hooked before the report's printer is selected, so that selection already
            // fills the paper size list; a name missing from the installed list selects nothing
            // and leaves the list empty.
            cboPrinter.SelectedIndexChanged += (s, e) => ListPaperSizes();
            cboPrinter.SelectedItem = Report.PrinterName;
            chkDefaultPrinter.Checked = Report.DefaultPrinter;
            // A stored quantity below 1, such as 0, is shown as 1, the box's minimum.
            numQuantity.Value = Report.QuantityToPrint < 1 ? 1 : Report.QuantityToPrint;
            Button ok = new Button { Text = "OK", Location = new Point(156, 136), DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", Location = new Point(236, 136), DialogResult = DialogResult.Cancel };
            // This runs before the OK button's DialogResult closes the form; Cancel, Escape and
            // the close box leave the report unchanged.
            ok.Click += (s, e) =>
            {
                IActiveReport.DefaultPrinter = chkDefaultPrinter.Checked;
                // With no printer selected, the report gets an empty printer name.
                IActiveReport.PrinterName = cboPrinter.SelectedItem as string ?? string.Empty;
                IActiveReport.QuantityToPrint = (int)numQuantity.Value;
                PrinterPaperSize = cboPaperSize.SelectedItem as PaperSize;
                Landscape = chkLandscape.Checked;
            };
            Controls.AddRange(new Control[] { chkDefaultPrinter, cboPrinter, numQuantity, cboPaperSize, chkLandscape, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        private void ListPaperSizes()
        {
            // The list is cleared first so a new printer's sizes never mix with the last one's;
            // the items are PaperSize objects and are read back as such on OK.
            cboPaperSize.Items.Clear();
            PrinterSettings settings = new PrinterSettings { PrinterName = (string)cboPrinter.SelectedItem };
            foreach (PaperSize size in settings.PaperSizes)
                cboPaperSize.Items.Add(size);
        }

        /// <summary>The tray the report prints from.</summary>
        public PaperSource PrinterTray { get; set; }
        /// <summary>
        /// Both stay null and false until OK is clicked.
        /// </summary>
        public PaperSize PrinterPaperSize { get; private set; }
        public bool Landscape { get; private set; }

        /// <summary>The printer chosen.</summary>
        public string PrinterName
        {
            // Reads through to the report, so it gives the chosen printer only after OK.
            get { return IActiveReport.PrinterName; }
        }

        /// <summary>The report, with the printer settings chosen.</summary>
        public IActiveReport IActiveReport { get; private set; }
    }
}
