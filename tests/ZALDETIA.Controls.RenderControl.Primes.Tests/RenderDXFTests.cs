/*
 * Writes a unit with four layers to DXF text using a list of layer tags, then checks which layers
 * and entities appear. It reads the text back through RenderDXF to confirm the chosen layers and a
 * full circle survive the round trip. Frame is absent from the tag list and Sash Glass is tagged
 * false, and both are left out.
 */
using System.Collections;
using System.Drawing;
using System.IO;
using System.Linq;
using Xunit;
using ZALDETIA.Controls.RenderControl.DrawDXF;

namespace ZALDETIA.Controls.RenderControl.Primes.Tests
{
    public class RenderDXFTests
    {
        [Fact]
        public void DrawPrimesDXF_WritesOnlyTheLayersTheListShowsAndListsThemAsLayers()
        {
            PrimeContainer unit = new PrimeContainer();
            foreach (string name in new[] { "Frame", "Glass", "Internal Grille", "Sash Glass" })
            {
                LayerContainer layer = new LayerContainer(name);
                layer.AddPrime(new DrawArc(5, 5, 2, 0, 360, 1, Color.Black));
                layer.AddPrime(new DrawText(0, 0, 1, Color.Black, name, "Arial"));
                unit.AddLayer(layer);
            }
            // As the scheduler's glass export asks: the glass and grille layers, one of them turned off.
            ArrayList tags = new ArrayList { new LayerTag("Glass", true), new LayerTag("Internal Grille", true), new LayerTag("Sash Glass", false) };

            string dxf = new RenderDXF(new ArrayList { unit }).DrawPrimesDXF(tags);

            // In DXF group codes, 0 starts an entity or table entry, 2 gives its name and 8 names
            // an entity's layer. The space in "Internal Grille" is written as an underscore.
            Assert.Contains("  0\nLAYER\n  2\nInternal_Grille\n", dxf);
            Assert.DoesNotContain("  2\nFrame\n", dxf);
            Assert.Contains("  0\nTEXT\n  8\nGlass\n", dxf);
            // The written text is read back as ASCII through a StreamReader; the first result
            // holds the unit's layers.
            ArrayList read = new RenderDXF().RenderDXFDrawing(new StreamReader(new MemoryStream(System.Text.Encoding.ASCII.GetBytes(dxf))));
            var layers = ((PrimeContainer)read[0]).oLayers.Cast<LayerContainer>().ToList();
            Assert.Equal(new[] { "Glass", "Internal_Grille" }, layers.Select(l => l.sLayerName));
            DrawArc circle = (DrawArc)layers[0].oPrimes[0];
            // The 0-to-360 arc comes back with centre (5,5), radius 2 and a full 360-degree sweep.
            Assert.Equal((5f, 5f, 2f, 360f), (circle.CenterX, circle.CenterY, circle.Radius, circle.SweepAngle));
        }
    }
}
