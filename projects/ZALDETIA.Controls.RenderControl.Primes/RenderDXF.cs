/*
 * Reads a DXF text file two lines at a time as group code and value, collecting each entity's
 * values until the next group 0 starts another entity. AddEntity then turns each LINE, ARC or
 * CIRCLE into a prime and adds it to a layer container named by group 8, all in one
 * PrimeContainer; other entities are dropped.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls.RenderControl.DrawDXF
{
    /// <summary>
    /// The render control's DXF renderer (not in the first commit): it reads the LINE, ARC and
    /// CIRCLE entities of a DXF drawing into primes, one layer container per DXF layer, and writes
    /// a drawing's primes as DXF (RenderDXF.Writer.cs).
    /// </summary>
    public partial class RenderDXF
    {
        /// <summary>The drawing as a list holding one PrimeContainer; null when it has no entities.</summary>
        public ArrayList RenderDXFDrawing(StreamReader Reader)
        {
            var layers = new Dictionary<string, LayerContainer>();
            var container = new PrimeContainer();
            string entity = null;
            var values = new Dictionary<int, string>();
            string code;
            // A code line with no value line after it ends reading.
            while ((code = Reader.ReadLine()) != null)
            {
                string value = Reader.ReadLine();
                if (value == null)
                    break;
                int group;
                // A pair whose code is not a number is dropped whole, so reading stays two lines
                // per step.
                if (!int.TryParse(code.Trim(), out group))
                    continue;
                if (group == 0)
                {
                    // Group 0 closes the entity collected so far; the first time, entity is null
                    // and the switch's default ignores it.
                    AddEntity(entity, values, layers, container);
                    entity = value.Trim();
                    values.Clear();
                }
                else
                {
                    // A group repeated within one entity keeps its last value.
                    values[group] = value.Trim();
                }
            }
            // The last entity is closed here when no group 0 follows it.
            AddEntity(entity, values, layers, container);
            return layers.Count == 0 ? null : new ArrayList { container };
        }

        private static void AddEntity(string entity, Dictionary<int, string> values, Dictionary<string, LayerContainer> layers, PrimeContainer container)
        {
            IDrawItems prime;
            switch (entity)
            {
                case "LINE":
                    prime = new DrawLine(Value(values, 10), Value(values, 20), Value(values, 11), Value(values, 21), 1, Color.Black);
                    break;
                case "ARC":
                    prime = new DrawArc(Value(values, 10), Value(values, 20), Value(values, 40), Value(values, 50), Value(values, 51), 1, Color.Black);
                    break;
                case "CIRCLE":
                    // A circle becomes an arc swept 0 to 360.
                    prime = new DrawArc(Value(values, 10), Value(values, 20), Value(values, 40), 0, 360, 1, Color.Black);
                    break;
                default:
                    return;
            }
            string name;
            // An entity without group 8 goes to layer "0".
            if (!values.TryGetValue(8, out name))
                name = "0";
            LayerContainer layer;
            // Layers join the container in the order their first entity is read.
            if (!layers.TryGetValue(name, out layer))
            {
                layer = new LayerContainer(name);
                layers.Add(name, layer);
                container.AddLayer(layer);
            }
            layer.AddPrime(prime);
        }

        private static float Value(Dictionary<int, string> values, int group)
        {
            string text;
            float result;
            // Missing or unreadable values become 0; the invariant culture reads "2.5" as 2.5 in
            // any locale.
            return values.TryGetValue(group, out text) && float.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out result) ? result : 0f;
        }
    }
}
