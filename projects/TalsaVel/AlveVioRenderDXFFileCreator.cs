// Stand-in for 178's DXF file creator (178_TalsaVel/src/AlveVioRenderDXFFileCreator.cs stays out of
// the build: the DXF writer it and AlveVioRenderDXF build on, RenderDXF.DrawPrimesDXF and the
// DrawDXF.Autocad namespace, are in no part). It has the members the programming points and 078's
// quote toolstrip call and writes the drawing's lines, arcs and texts, each on its layer, and its
// dimension lines through 178's AlveVioDrawDimensionLine, as a plain DXF entities section; the layer
// filter, the border and the info label are not applied.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;

namespace TalsaVel
{
    public static class AlveVioRenderDXFFileCreator
    {
        public static void CreateDXFFile(PrimeContainerList primeContainers, ArrayList visibilityLayers, bool useBorder)
        {
            string fileName;
            Stream fileStream;
            if (AlveVioExportCADHelper.OpenSaveFileDialog(out fileName, out fileStream, true, CADExportFileType.DXF) == DialogResult.OK)
                WriteDXF(primeContainers, fileStream);
        }

        /// <summary>
        /// One file for each line with a drawing, named after the chosen file plus the line's
        /// number ("quote.dxf" and line 3 give "quote3.dxf" beside it); an empty name writes none.
        /// </summary>
        public static void CreateDXFFiles(clsQuotation quote, List<clsLineItemMaster> lineItemMasters, bool useBorder, string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
                return;
            foreach (clsLineItemMaster lineItemMaster in lineItemMasters)
            {
                ArrayList primes = new PrimeConverter().ConvertStreamToPrimes(lineItemMaster.SerializedDrawingPrimes);
                if (primes != null)
                    WriteDXF(new PrimeContainerList(primes), File.Create(Path.Combine(Path.GetDirectoryName(fileName),
                        Path.GetFileNameWithoutExtension(fileName) + lineItemMaster.Number + Path.GetExtension(fileName))));
            }
        }

        private static void WriteDXF(PrimeContainerList primeContainers, Stream fileStream)
        {
            using (StreamWriter writer = new StreamWriter(fileStream))
            {
                Pair(writer, 0, "SECTION");
                Pair(writer, 2, "ENTITIES");
                foreach (PrimeContainer container in primeContainers)
                {
                    WritePrimes(writer, container.oPrimes, "0");
                    foreach (LayerContainer layer in container.oLayers)
                        WritePrimes(writer, layer.oPrimes, layer.sLayerName);
                }
                Pair(writer, 0, "ENDSEC");
                Pair(writer, 0, "EOF");
            }
        }

        private static void WritePrimes(TextWriter writer, ArrayList primes, string layer)
        {
            foreach (object prime in primes)
            {
                DrawLine line = prime as DrawLine;
                DrawArc arc = prime as DrawArc;
                DrawText text = prime as DrawText;
                DrawDimensionLine dimension = prime as DrawDimensionLine;
                if (dimension != null)
                {
                    // As 178's AlveVioRenderDXF writes it: its copy, sized 0.125 inch (the sheet's padding).
                    AlveVioDrawDimensionLine alveVioDimension = new AlveVioDrawDimensionLine(dimension);
                    alveVioDimension.Size = 0.125f;
                    StringBuilder entity = new StringBuilder();
                    alveVioDimension.DrawThisPrimeDXF(ref entity, layer);
                    writer.Write(entity.ToString());
                }
                else if (line != null)
                {
                    Pair(writer, 0, "LINE"); Pair(writer, 8, layer);
                    Pair(writer, 10, line.X1); Pair(writer, 20, line.Y1); Pair(writer, 11, line.X2); Pair(writer, 21, line.Y2);
                }
                else if (arc != null)
                {
                    Pair(writer, 0, "ARC"); Pair(writer, 8, layer);
                    Pair(writer, 10, arc.CenterX); Pair(writer, 20, arc.CenterY); Pair(writer, 40, arc.Radius);
                    Pair(writer, 50, arc.StartAngleRaw); Pair(writer, 51, arc.EndAngleRaw);
                }
                else if (text != null)
                {
                    Pair(writer, 0, "TEXT"); Pair(writer, 8, layer);
                    Pair(writer, 10, text.X); Pair(writer, 20, text.Y); Pair(writer, 40, text.Height);
                    Pair(writer, 1, text.Text ?? string.Empty); Pair(writer, 50, text.Rotation);
                }
            }
        }

        private static void Pair(TextWriter writer, int code, string value)
        {
            writer.WriteLine(code.ToString(CultureInfo.InvariantCulture));
            writer.WriteLine(value);
        }

        private static void Pair(TextWriter writer, int code, float value)
        {
            Pair(writer, code, value.ToString(CultureInfo.InvariantCulture));
        }
    }
}
