/*
 * Builds a toolstrip with one CAD split button whose drop-down offers DXF export and PDF export
 * with or without a border, and drives it from region events. The module sets Module and then
 * calls Initialize, which subscribes to three events. One event stores the quote and lines that
 * the export handlers use, one disables the button, and one stores the lines and application
 * object and enables the button when a line has a drawing. DXF export runs on the UI thread, while
 * PDF export runs on a BackgroundWorker that reads these shared fields.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenQuoteControls.CustomUI;
using TormeVex.Quotation;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using TalsaVel;
using TorraTo.Properties;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Resource = TorraTo.Resources.Strings;

namespace TorraTo.MasterControlQuoteToolstrip
{
    class MasterControlQuoteToolstrip : IMasterControlQuoteToolstripView, IView
    {
        public ToolStrip CustomToolstrip {get; set;}
        
        /// <summary>
        /// Items switched by DisableToolstrip and UpdateToolstripButtons; it holds the CAD split
        /// button only, not its drop-down items.
        /// </summary>
        private List<ToolStripItem> m_oCustomToolstripItems = new List<ToolStripItem>();
        private BackgroundWorker m_oBackGroundWorker = new BackgroundWorker();
        /// <summary>
        /// One lock shared by every worker this instance starts, so an export on a replacement
        /// worker still waits for one running on the old worker.
        /// </summary>
        private readonly object m_oExportLock = new object();
        /// <summary>
        /// Set by CustomToolstripEvent and null until that event first arrives; its Quote and
        /// SelectedLIMs feed both export handlers.
        /// </summary>
        private CustomToolstripEventParameters m_oCustomButtonInfo;
        private clsQuotation m_oQuote;
        /// <summary>
        /// Used only to decide whether to enable the button; the exports take their lines from
        /// m_oCustomButtonInfo instead.
        /// </summary>
        private List<clsLineItemMaster> m_oSelectedLIMs;
        /// <summary>
        /// Its AppConfig.CustomXML supplies the report names, and it is passed to the PDF renderer
        /// on the worker thread.
        /// </summary>
        private clsApplicationObject m_oAppObject;

        public MasterControlQuoteToolstrip()
        {
            ViewName = "MasterControlQuoteCustomToolstrip";

            ToolStripSplitButton cadExportButton = new ToolStripSplitButton();
            cadExportButton.Name = "CAD";
            cadExportButton.Text = Resource.CAD;
            cadExportButton.Image = Properties.Resources.tsbtnCAD_Image;
            cadExportButton.TextImageRelation = TextImageRelation.ImageAboveText;
            ToolStripMenuItem tsmiDXFExport = new ToolStripMenuItem();
            tsmiDXFExport.Name = "CustomDXF";
            tsmiDXFExport.Text = Resource.ExportDXF;
            cadExportButton.DropDownItems.Add(tsmiDXFExport);
            tsmiDXFExport.Click += new EventHandler(tsmiCADExport_Click);
            ToolStripMenuItem tsmiPDFExport = new ToolStripMenuItem();
            tsmiPDFExport.Name = "ExportPDF";
            tsmiPDFExport.Text = Resource.ExportPDF;
            cadExportButton.DropDownItems.Add(tsmiPDFExport);
            tsmiPDFExport.Click += new EventHandler(tsmiPDFExport_Click);
            ToolStripMenuItem pdfExportWithBorderButton = new ToolStripMenuItem();
            // tsmiPDFExport_Click compares against this exact Name to choose the bordered report,
            // so changing it on one side only sends this item down the borderless path.
            pdfExportWithBorderButton.Name = "ExportPDFWidhBorder";
            pdfExportWithBorderButton.Text = Resource.ExportPDFWithBorder;
            cadExportButton.DropDownItems.Add(pdfExportWithBorderButton);
            pdfExportWithBorderButton.Click += new EventHandler(tsmiPDFExport_Click);

            CustomToolstrip = new ToolStrip();
            CustomToolstrip.Items.Add(cadExportButton);
            
            m_oCustomToolstripItems.Add(cadExportButton);
            // The worker is reused while it is idle; an export started while it is busy gets a
            // worker of its own.
            m_oBackGroundWorker.DoWork += new DoWorkEventHandler(backgroundWorker_DoWork);

        }


        public void Initialize()
        {
            SubscribeToEvents();
        }

        private void SubscribeToEvents()
        {
            // Each event replaces the stored info, so the next click exports whatever quote and
            // lines arrived last.
            Module.RegionEventAggregator.GetEvent<CustomToolstripEvent>().Subscribe(
                    (args) =>
                    {
                        m_oCustomButtonInfo = args;
                    }, true);

            Module.RegionEventAggregator.GetEvent<DisableCustomToolstripEvent>().Subscribe(
                 (args) =>
                 {
                     DisableToolstrip();
                 });

            Module.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Subscribe(
                 (args) =>
                 {
                     if (args != null)
                     {
                         m_oQuote = args.Quote;
                         m_oSelectedLIMs = args.SelectedLIMs;
                         m_oAppObject = args.AppObject;
                         UpdateToolstripButtons();
                     }
                 });
        }

        private void DisableToolstrip()
        {
            foreach (ToolStripItem item in m_oCustomToolstripItems)
            {
                item.Enabled = false;
            }
        }

        /// <summary>
        /// Only ever enables. When no lines are selected or none has a drawing, the button keeps
        /// its current state, and turning it off is left to DisableCustomToolstripEvent.
        /// </summary>
        private void UpdateToolstripButtons()
        {
            if (m_oSelectedLIMs != null && m_oSelectedLIMs.Count > 0 && !AllLinesHaveNoDrawing())
            {
                foreach (ToolStripItem item in m_oCustomToolstripItems)
                {
                    item.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Checks every line without stopping early and returns false once any line's
        /// SerializedDrawingPrimes converts to a non-null result. For example, with three lines
        /// where only the second converts, it returns false and the button is enabled.
        /// </summary>
        private bool AllLinesHaveNoDrawing()
        {
            //If all lines have no Drawing
            bool bNoDrawing = true;
            foreach (clsLineItemMaster limTag in m_oSelectedLIMs)
            {
                PrimeConverter oPrimeConverter = new PrimeConverter();
                if (oPrimeConverter.ConvertStreamToPrimes(limTag.SerializedDrawingPrimes) != null)
                {
                    bNoDrawing = false;
                }
            }
            return bNoDrawing;
        }

        private void tsmiCADExport_Click(object sender, EventArgs e)
        {
            string fileName = string.Empty;
            Stream oStream = null;

            // Only the chosen file name is passed on; the DXF creator runs synchronously with the
            // quote and lines from the last CustomToolstripEvent.
            if (AlveVioExportCADHelper.OpenSaveFileDialog(out fileName, out oStream, false, CADExportFileType.DXF) == DialogResult.OK)
            {
                AlveVioRenderDXFFileCreator.CreateDXFFiles(m_oCustomButtonInfo.Quote, m_oCustomButtonInfo.SelectedLIMs, true, fileName);
            }
        }

        private void tsmiPDFExport_Click(object sender, EventArgs e)
        {
            string fileName = string.Empty;
            Stream oStream = null;
            bool useBorder = false;

            LorriTro.LorriTro config = new LorriTro.LorriTro(m_oAppObject.AppConfig.CustomXML);
            string reportName = config.ReportWithoutBorderName;

            // Both PDF items share this handler. The bordered item gives useBorder true and
            // ReportWithBorderName, while the plain item keeps false and ReportWithoutBorderName.
            if (((ToolStripMenuItem)sender).Name == "ExportPDFWidhBorder")
            {
                useBorder = true;
                reportName = config.ReportWithBorderName;
            }

            if (AlveVioExportCADHelper.OpenSaveFileDialog(out fileName, out oStream, false, CADExportFileType.StudioPDF) == DialogResult.OK)
            {
                // The order here must match the positions that backgroundWorker_DoWork unpacks.
                // The lines are captured at click time.
                object[] workerArgs = { fileName, m_oCustomButtonInfo.SelectedLIMs, reportName, useBorder };

                // RunWorkerAsync throws InvalidOperationException on a busy worker, so a fresh one
                // is made; the busy one still finishes its own export.
                if (m_oBackGroundWorker.IsBusy)
                {
                    m_oBackGroundWorker = new BackgroundWorker();
                    m_oBackGroundWorker.DoWork += new DoWorkEventHandler(backgroundWorker_DoWork);
                }
                m_oBackGroundWorker.RunWorkerAsync(workerArgs);
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread. It renders only when neither the event args nor the worker
        /// signal cancellation, then unpacks the four arguments by position.
        /// </summary>
        private void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = (BackgroundWorker)sender;

            if (!e.Cancel)
            {
                if (worker == null || !worker.CancellationPending)
                {
                    var workerArgs = (object[])e.Argument;
                    string fileName = (string)workerArgs[0];
                    var selectedLims = (List<clsLineItemMaster>)workerArgs[1];
                    string reportName = (string)workerArgs[2];
                    bool useBorder = (bool)workerArgs[3];

                    var renderPDF = new AlveVioRenderPDF(m_oAppObject);
                    {
                        renderPDF.ReportName = reportName;
                        renderPDF.UseBorder = useBorder;
                    }

                    // The quote is read from the shared field at run time rather than captured
                    // with the arguments, so a CustomToolstripEvent arriving mid-export changes
                    // it. Exports take turns, as each writes its lines' temporary files, named by
                    // line ID, beside its PDFs.
                    lock (m_oExportLock)
                    {
                        renderPDF.ExportPdf(fileName, m_oCustomButtonInfo.Quote, selectedLims);
                    }
                } 
            }
        }

        /// <summary>
        /// Searches the list for a LayerTag with this exact, case-sensitive name and stops at the
        /// first match. An empty list gives false, and an element of another type throws
        /// InvalidCastException.
        /// </summary>
        private bool HasLayer(ArrayList oAL, string sName)
        {
            bool bReturn = false;
            foreach (Object obj in oAL)
            {
                LayerTag oLT = (LayerTag)obj;
                if (oLT.sName == sName)
                {
                    bReturn = true;
                    break;
                }
            }
            return bReturn;
        }

        public IModule Module { get; set; }

        public string ViewName { get; set; }
    }
}
