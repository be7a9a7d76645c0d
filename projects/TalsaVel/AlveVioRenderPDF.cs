/*
 * Exports the drawing of each line item master in a quotation to its own PDF, using the active
 * report named by ReportName. For each master whose drawing primes deserialize, ExportPdf writes a
 * temporary XML data file via PackageLineItemMaster and WriteLineItemMaster, runs the report
 * against it to produce the PDF, and deletes the data file afterwards. The XML includes the
 * drawing, which GetLIMImageBase64String renders to a PNG bitmap after AdjustDimensionLines has
 * rewritten the dimension texts. ReportName and UseBorder are read during export, so both should
 * be set before ExportPdf is called.
 */
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.IInvoiceCreator;
using ZALDETIA.Reporting;
using ZALDETIA.Reporting.DataSource;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Xml;

namespace TalsaVel
{
    public class AlveVioRenderPDF
    {
        private clsApplicationObject m_oAppObject;
        private bool m_bUseBorder;
        /// <summary>
        /// Bitmap size in pixels for the rendered drawing when UseBorder is false; when it is true
        /// the _WITH_BODER pair replaces both values.
        /// </summary>
        private int DRAWING_WIDTH = 774;
        private int DRAWING_HEIGHT = 594;
        private int DRAWING_WIDTH_WITH_BODER = 612;
        private int DRAWING_HEIGHT_WITH_BODER = 522;
        private string m_sReportName;

        public AlveVioRenderPDF(clsApplicationObject appObject)
        {
            m_oAppObject = appObject;
        }

        /// <summary>
        /// Does nothing when fileName is null or empty, or when no active report matches
        /// ReportName. Each output name is the target directory, the file name without extension,
        /// the master's Number and the original extension, so C:\out\job.pdf with Number 3 gives
        /// C:\out\job3.pdf. Masters whose drawing primes do not deserialize produce no file.
        /// </summary>
        public void ExportPdf(String fileName, clsQuotation quote, List<clsLineItemMaster> lineItemMasters)
        {
            if (!string.IsNullOrEmpty(fileName))
            {
                var dir = Path.GetDirectoryName(fileName);
                var extension = Path.GetExtension(fileName);
                var fileNameWithOut = Path.GetFileNameWithoutExtension(fileName);
                var reportOption = new ReportOptions();
                // The full active report list is passed to RunAndExportReport along with the
                // chosen report's definition. It is fetched with a null ID list and a single null
                // quote-number entry.
                ActiveReportList activeReports = m_oAppObject.LocalDataAccess.GetAllActiveReports((List<Guid>)null, false, m_oAppObject.AppConfig.ManufacturerSeeAllReports, new List<ReportQuoteNum?> { null });
                ActiveReport activeReport = m_oAppObject.LocalDataAccess.GetActiveReport(m_sReportName);
                if (activeReport != null)
                {
                    foreach (clsLineItemMaster lineItemMaster in lineItemMasters)
                    {
                        // This deserialization only tests that the drawing is readable;
                        // GetLIMImageBase64String deserializes it again to render it.
                        PrimeConverter pc = new PrimeConverter();
                        if (pc.ConvertStreamToPrimes(lineItemMaster.SerializedDrawingPrimes) != null)
                        {
                            // The temporary data file is named by the master's ID inside the
                            // output directory, and the finally block deletes it whether the
                            // report run succeeds or throws.
                            var lineItemMasterFile = Path.Combine(dir, lineItemMaster.LineItemMasterID.ToString());
                            try
                            {
                                var cadFileName = System.IO.Path.Combine(dir, string.Format("{0}{1}{2}", fileNameWithOut, lineItemMaster.Number.ToString(), extension));
                                // The data file is fully written and its stream disposed before
                                // the report reads it from lineItemMasterFile.
                                PackageLineItemMaster(lineItemMasterFile, quote, lineItemMaster);
                                ReportHelper.RunAndExportReport(ReportExportTypes.PDF, lineItemMasterFile, true, activeReport.Definition, activeReport.RecordSetPattern, activeReports, cadFileName, activeReport.LayoutType, activeReport.ScriptReferences, m_oAppObject.AppConfig.ActiveReportsTimeout);
                            }
                            catch { throw; }
                            finally
                            {
                                // clean up temporary lineItemMasterFile
                                if (File.Exists(lineItemMasterFile))
                                    File.Delete(lineItemMasterFile);
                            }
                        }
                    }
                }
            }
        }

        public bool UseBorder
        {
            get { return m_bUseBorder; }
            set { m_bUseBorder = value;}
        }

        public string ReportName
        {
            get { return m_sReportName; }
            set { m_sReportName = value; }
        }

        #region Private Methods

        /// <summary>
        /// Writes one XML document with a single LineItemMaster root to fileName; the writer is
        /// flushed and closed inside the using block, before the stream is disposed.
        /// </summary>
        private void PackageLineItemMaster(String fileName, clsQuotation quote, clsLineItemMaster lineItemMaster)
        {
            // write quote data to file
            using (Stream lineItemMasterStream = InvoiceCreatorHelper.GetReportSaveToFileStream(new FileInfo(fileName)))
            {
                XmlWriter xmlWriter = XmlWriter.Create(lineItemMasterStream, TormeVex.XmlSettingHelper.GetSettings());
                xmlWriter.WriteStartDocument();
                WriteLineItemMaster(quote, lineItemMaster, new XmlWriterValidationWrapper(xmlWriter));
                xmlWriter.WriteEndDocument();
                xmlWriter.Flush();
                xmlWriter.Close();
            }
        }

        /// <summary>
        /// Writes the child elements in a fixed order: CultureInfo, QuoteNumber, LineItemMasterID,
        /// LineItemMasterNumber, Quantity, RoomLocation, Date, Drawing.
        /// </summary>
        private void WriteLineItemMaster(clsQuotation QuoteData, clsLineItemMaster lineItemMaster, XmlWriterValidationWrapper xmlTextWriter)
        {
            xmlTextWriter.WriteStartElement("LineItemMaster");
            // The CultureInfo element carries the current culture's name and LCID as attributes
            // and its display name as text.
            xmlTextWriter.WriteStartElement("CultureInfo");
            xmlTextWriter.WriteAttributeString("name", System.Globalization.CultureInfo.CurrentCulture.Name);
            xmlTextWriter.WriteAttributeString("id", System.Globalization.CultureInfo.CurrentCulture.LCID.ToString());
            xmlTextWriter.WriteString(System.Globalization.CultureInfo.CurrentCulture.DisplayName);
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("QuoteNumber");
            // A null quote writes Unknown, a quote with a null or empty number writes TBD, and any
            // other quote writes its number.
            xmlTextWriter.WriteString(QuoteData != null ? String.IsNullOrEmpty(QuoteData.QuoteNumber) ? Resources.Strings.TBD : QuoteData.QuoteNumber : Resources.Strings.Unknown);
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("LineItemMasterID");
            xmlTextWriter.WriteString(lineItemMaster.LineItemMasterID.ToString());
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("LineItemMasterNumber");
            xmlTextWriter.WriteString(lineItemMaster != null ? lineItemMaster.Number.ToString() : Resources.Strings.Unknown);
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("Quantity");
            xmlTextWriter.WriteString(lineItemMaster != null ? lineItemMaster.Quantity.ToString() : Resources.Strings.Unknown);
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("RoomLocation");
            // The room is taken from the first line item only. With no line items it stays
            // Unknown; when the first item's Room is null or empty, None Assigned is written
            // instead.
            var roomLocation = Resources.Strings.Unknown;
            if (lineItemMaster != null && lineItemMaster.LineItems != null && lineItemMaster.LineItems.Count > 0)
            {
                clsLineItem lineItem = (clsLineItem)lineItemMaster.LineItems[0];
                if (lineItem != null)
                {
                    roomLocation = lineItem.Room;
                }

                #region Bug 43328 - Room Name Report Issue
                if (string.IsNullOrEmpty(roomLocation))
                    roomLocation = "None Assigned";
                #endregion
            }
            xmlTextWriter.WriteString(roomLocation);
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("Date");
            // The date is the moment of export, in the current culture's short date format.
            xmlTextWriter.WriteString(DateTime.Now.ToShortDateString());
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteStartElement("Drawing");
            // Empty text when the drawing primes cannot be deserialized.
            xmlTextWriter.WriteString(GetLIMImageBase64String(lineItemMaster));
            xmlTextWriter.WriteEndElement();

            xmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Deserializes the drawing primes, rewrites dimension texts, renders a wireframe drawing
        /// in black on white into a bitmap and returns it as a Base64-encoded PNG string. Returns
        /// an empty string when deserialization yields null.
        /// </summary>
        private string GetLIMImageBase64String(clsLineItemMaster lineItemMaster)
        {
            PrimeConverter pc = new PrimeConverter();
            ArrayList locPrimeContainers = pc.ConvertStreamToPrimes(lineItemMaster.SerializedDrawingPrimes);
            if (locPrimeContainers == null)
            {
                return string.Empty;
            }
            PrimeContainerList pcl = new PrimeContainerList(locPrimeContainers);
            AdjustDimensionLines(pcl);

            RenderParams renderParams = new RenderParams(-1f, -1f, -1f, -1, new PointF(0f, 0f), true, true, true);
            // Windows are filled on both sides, light blue outside and white inside, on a white
            // background, and lines that would be white are drawn black.
            renderParams.WindowFillOption = WindowFillOptions.ColorBothSidesDouble;
            renderParams.WindowFillOuterColor = System.Drawing.Color.LightBlue;
            renderParams.WindowFillInnerColor = System.Drawing.Color.White;
            renderParams.BackgroundColor = System.Drawing.Color.White;
            renderParams.LineColorInsteadOfWhite = System.Drawing.Color.Black;

            ZALDETIA.Controls.RenderControl.RenderDrawing renderDrawing = new ZALDETIA.Controls.RenderControl.RenderDrawing();
            renderDrawing.HideDimensions = false;
            renderDrawing.HideTextPrimes = false;
            // Dimensions and text primes stay visible, so the dimension texts set by
            // AdjustDimensionLines appear in the image.
            renderDrawing.WireOnly = true;
            renderDrawing.BlackOnWhite = true;
            renderDrawing.PrimeContainers = pcl;

            // For example, UseBorder false gives a 774 by 594 bitmap, and true gives 612 by 522.
            var imageWidth = DRAWING_WIDTH;
            var imageHeight = DRAWING_HEIGHT;
            if (m_bUseBorder)
            {
                imageWidth = DRAWING_WIDTH_WITH_BODER;
                imageHeight = DRAWING_HEIGHT_WITH_BODER;
            }
            
            using (Bitmap bitmap = new Bitmap(imageWidth, imageHeight))
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                {
                    Rectangle rect = new Rectangle(0, 0, bitmap.Width, bitmap.Height);
                    // The drawing is made on a buffered surface allocated over the bitmap's
                    // Graphics. Render copies it onto the bitmap, so the bitmap must be saved only
                    // after Render.
                    using (BufferedGraphicsContext currentContext = BufferedGraphicsManager.Current)
                    {
                        using (BufferedGraphics bgDrawingGraphics = currentContext.Allocate(g, rect))
                        {
                            renderDrawing.DrawOnMe(bgDrawingGraphics.Graphics, bitmap.Width, bitmap.Height, true, true, System.Drawing.Color.White, null, renderParams);
                            bgDrawingGraphics.Render();
                            using (MemoryStream ms = new MemoryStream())
                            {
                                bitmap.Save(ms, ImageFormat.Png);
                                // ToArray returns only the written PNG bytes.
                                return Convert.ToBase64String(ms.ToArray());
                            }
                        }                        
                    }
                }
            }
        }

        /// <summary>
        /// Passes the text of every dimension line through
        /// AlveVioExportCADHelper.OverrideDimensionText and keeps the original text when the result
        /// is null or empty. It changes the primes in place, so the rendered drawing uses the new
        /// texts.
        /// </summary>
        private void AdjustDimensionLines(PrimeContainerList primeContainers)
        {
            foreach (PrimeContainer pc in primeContainers)
            {
                foreach (IDrawItems drawItem in pc.oPrimes)
                {
                    DrawDimensionLine dimensionLine = drawItem as DrawDimensionLine;
                    if (dimensionLine != null)
                    {
                        string dimensionText = AlveVioExportCADHelper.OverrideDimensionText(dimensionLine.DimensionText);
                        if (!string.IsNullOrEmpty(dimensionText))
                            dimensionLine.DimensionText = dimensionText;
                    }
                }

                // Only visible layers are scanned; dimension lines on invisible layers keep their
                // text.
                foreach (LayerContainer lc in pc.oLayers)
                {
                    if (!lc.Invisible)
                    {
                        foreach (object prime in lc.oPrimes)
                        {
                            DrawDimensionLine dimensionLine = prime as DrawDimensionLine;
                            if (dimensionLine != null)
                            {
                                string dimensionText = AlveVioExportCADHelper.OverrideDimensionText(dimensionLine.DimensionText);
                                if (!string.IsNullOrEmpty(dimensionText))
                                    dimensionLine.DimensionText = dimensionText;
                            }
                        }
                    }
                }
            }
        }
        #endregion
    }
}
