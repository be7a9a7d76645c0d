/*
 * Checks that AlveVioRenderDXFFileCreator writes drawn units as DXF: one file per line item master
 * with a scaled label of quote, line, quantity and room under the drawing, and one file from the
 * layers a host shows. Each test writes into a fresh temporary path and checks the text. It then
 * reads the file back with RenderDXF to compare layers and shapes, and deletes what it made.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.DrawDXF;
using ZALDETIA.Controls.RenderControl.Primes;

namespace TalsaVel.Tests
{
    public class AlveVioRenderDXFFileCreatorTests
    {
        /// <summary>A 36 by 60 unit drawn as the PK library draws it: its frame and glass layers, and its width's dimension line.</summary>
        private static PrimeContainerList DrawnUnit()
        {
            var unit = new PrimeContainer { sName = "Unit" };
            var frame = new LayerContainer("Frame");
            frame.AddPrime(new DrawRectangle(0, 0, 36, 60, 1, Color.Black));
            var glass = new LayerContainer("Glass");
            // The glass rectangle is inset 2 units on each side, 32 by 56, which the read-back
            // checks through the layer's limits.
            glass.AddPrime(new DrawRectangle(2, 2, 32, 56, 1, Color.Black));
            var dimensions = new LayerContainer("Frame Dims");
            dimensions.AddPrime(new DrawDimensionLine(0, 0, 36, 0, 1, "36", 1, Color.Black, "Arial", 0, DimensionOrientation.Horizontal));
            unit.AddLayer(frame);
            unit.AddLayer(glass);
            unit.AddLayer(dimensions);
            return new PrimeContainerList { unit };
        }

        [Fact]
        public void CreateDXFFiles_WritesEachLinesDrawingWithItsLabelUnderItAndTheReaderReadsItBack()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            try
            {
                PrimeContainerList drawing = DrawnUnit();
                // The invisible Grid layer is added to the unit to check that hidden layers are
                // not written.
                var hidden = new LayerContainer("Grid") { Invisible = true };
                hidden.AddPrime(new DrawLine(0, 0, 1, 1, 1, Color.Black));
                ((PrimeContainer)drawing[0]).AddLayer(hidden);
                // The configurator keeps the line's drawing as the converter writes it; the quote toolstrip exports the selected lines.
                var line = new clsLineItemMaster { Number = 3, Quantity = 2, SerializedDrawingPrimes = new PrimeConverter().ConvertPrimeToStream(drawing) };
                line.LineItems.Add(new clsLineItem { Room = "Kitchen" });
                // The file name comes from "quote.dxf" with the line's number 3 put before the
                // extension, giving "quote3.dxf".
                AlveVioRenderDXFFileCreator.CreateDXFFiles(new clsQuotation { QuoteNumber = "Q-100" }, new List<clsLineItemMaster> { line }, true, Path.Combine(folder, "quote.dxf"));

                string file = Path.Combine(folder, "quote3.dxf");
                string text = File.ReadAllText(file);
                // The dimension's layer name is written with its space as an underscore.
                Assert.Contains("DIMENSION\n100\nAcDbEntity\n  8\nFrame_Dims\n", text);
                Assert.Contains("Quote: Q-100", text);
                Assert.Contains("Line: 3   Qty: 2", text);
                Assert.Contains("Room: Kitchen", text);
                ArrayList read = new RenderDXF().RenderDXFDrawing(new StreamReader(file));
                // Layers are keyed by name, so a repeated name would throw; the three expected at
                // the end are Frame, Glass and AlveVio_Info_Label, the reader giving no layer for
                // the dimension entity.
                var layers = ((PrimeContainer)read[0]).oLayers.Cast<LayerContainer>().ToDictionary(l => l.sLayerName);
                var frame = layers["Frame"].oPrimes.Cast<DrawLine>().ToList();
                // The frame rectangle comes back as four lines, one of them the right edge at x 36
                // from 0 to 60.
                Assert.Equal(4, frame.Count);
                Assert.Contains(frame, l => l.X1 == 36 && l.Y1 == 0 && l.X2 == 36 && l.Y2 == 60);
                Assert.Equal(new RectangleF(2, 2, 32, 56), layers["Glass"].Limits);
                // The label is scaled to the drawing (36 wide: 36/10.5 units an inch) and centred below it.
                RectangleF label = layers["AlveVio_Info_Label"].Limits;
                Assert.Equal(6.25 * 36 / 10.5, label.Width, 3);
                Assert.Equal(18, label.X + label.Width / 2, 3);
                Assert.True(label.Bottom < 0);
                // The hidden layer is left out.
                Assert.Equal(3, layers.Count);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void CreateDXFFile_WritesTheLayersTheHostShowsIntoTheFileChosenInTheDialog()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".dxf");
            try
            {
                // The host's layer list, the glass hidden by the user.
                var layers = new ArrayList { new LayerTag("Frame", true), new LayerTag("Glass", false), new LayerTag("Frame Dims", true) };
                // CreateDXFFile opens a save dialog; the callback gets it, fills in the file name
                // and clicks accept, returning the dialog's result.
                MessageBoxCloser.Answer(() => AlveVioRenderDXFFileCreator.CreateDXFFile(DrawnUnit(), layers, false), dialog =>
                {
                    // Mono's save dialog: the file name box is its empty plain combo box.
                    var controls = new Stack<Control>(new[] { (Control)dialog });
                    // Walks every control under the dialog depth first with a stack; the exact
                    // type check skips controls derived from ComboBox, and only an empty one gets
                    // the path.
                    while (controls.Count > 0)
                        foreach (Control c in controls.Pop().Controls)
                        {
                            controls.Push(c);
                            if (c.GetType() == typeof(ComboBox) && c.Text == "") c.Text = file;
                        }
                    ((Button)dialog.AcceptButton).PerformClick();
                    return dialog.DialogResult;
                });

                Assert.Contains("DIMENSION\n100\nAcDbEntity\n  8\nFrame_Dims\n", File.ReadAllText(file));
                var read = ((PrimeContainer)new RenderDXF().RenderDXFDrawing(new StreamReader(file))[0]).oLayers.Cast<LayerContainer>().Select(l => l.sLayerName).ToList();
                Assert.Contains("Frame", read);
                // Glass, not shown by the host, is not written, while Frame is.
                Assert.DoesNotContain("Glass", read);
            }
            finally
            {
                // File.Delete does nothing if the file was never written, so the finally block
                // does not hide a failed assert.
                File.Delete(file);
            }
        }
    }
}
