using System.Collections;
using System.Collections.Generic;
using System.Text;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls.RenderControl.DrawDXF
{
    public partial class RenderDXF
    {
        /// <summary>The drawing's prime containers.</summary>
        protected ArrayList oAL;
        protected bool bExportDimensionLine;
        protected bool bExportPolylineAsLineArcs;
        protected bool m_bExportDrawText = true;

        public RenderDXF()
        {
        }

        public RenderDXF(ArrayList PrimeContainers)
        {
            oAL = PrimeContainers;
        }

        public ArrayList PrimeContainers
        {
            get { return oAL; }
            set { oAL = value; }
        }

        /// <summary>Whether the file lists its layers (a LAYER table); whether dimension lines are written; whether each container is a layer of its own name; whether a polyline layer is written as its lines and arcs.</summary>
        public bool SaveLayerInfo { get; set; } = true;
        public bool ExportDimensionLine { get { return bExportDimensionLine; } set { bExportDimensionLine = value; } }
        public bool PCasLayer { get; set; }
        public bool ExportPolylineAsLineArcs { get { return bExportPolylineAsLineArcs; } set { bExportPolylineAsLineArcs = value; } }

        /// <summary>The whole drawing as DXF.</summary>
        public string DrawPrimesDXF()
        {
            return DrawPrimesDXF(null);
        }

        /// <summary>The drawing as DXF, only the layers shown in oLayers (LayerTags) when it names any.</summary>
        public virtual string DrawPrimesDXF(ArrayList oLayers)
        {
            StringBuilder sb = new StringBuilder();
            ArrayList primes = oAL ?? new ArrayList();
            if (SaveLayerInfo)
            {
                List<string> names = new List<string>();
                foreach (PrimeContainer container in primes)
                    foreach (LayerContainer layer in container.oLayers)
                        if (!names.Contains(LayerName(container, layer)) && IsWritten(oLayers, layer))
                            names.Add(LayerName(container, layer));
                sb.Append("  0\nSECTION\n  2\nTABLES\n  0\nTABLE\n  2\nLAYER\n 70\n" + names.Count + "\n");
                foreach (string name in names)
                    sb.Append("  0\nLAYER\n  2\n" + name + "\n 70\n0\n 62\n7\n  6\nCONTINUOUS\n");
                sb.Append("  0\nENDTAB\n  0\nENDSEC\n");
            }
            WriteEntities(ref sb, oLayers, primes);
            sb.Append("  0\nEOF\n");
            return sb.ToString();
        }

        /// <summary>The ENTITIES section: each written layer's primes, each by its own writer (dimension lines and texts as the settings say), or a polyline layer as its polyline.</summary>
        protected virtual void WriteEntities(ref StringBuilder stringBuilder, ArrayList visibilityLayers, ArrayList primes)
        {
            stringBuilder.Append("  0\nSECTION\n  2\nENTITIES\n");
            for (int i = 0; i < primes.Count; i++)
            {
                PrimeContainer oContainer = (PrimeContainer)primes[i];
                for (int j = 0; j < oContainer.oLayers.Count; j++)
                {
                    LayerContainer oLayer = (LayerContainer)oContainer.oLayers[j];
                    if (!IsWritten(visibilityLayers, oLayer))
                        continue;
                    if (!bExportPolylineAsLineArcs && oLayer.bSaveAsPoly)
                    {
                        oLayer.DrawDXFAsPoly(ref stringBuilder, oContainer.sName, ((16 + ((i + 1) * 10)) + j).ToString("X"), bExportDimensionLine, m_bExportDrawText);
                        continue;
                    }
                    foreach (IDrawItems prime in oLayer.oPrimes)
                        if ((bExportDimensionLine || !(prime is DrawDimensionLine)) && (m_bExportDrawText || !(prime is DrawText)))
                            prime.DrawThisPrimeDXF(ref stringBuilder, LayerName(oContainer, oLayer));
                }
            }
            stringBuilder.Append("  0\nENDSEC\n");
        }

        private static bool IsWritten(ArrayList visibilityLayers, LayerContainer layer)
        {
            return !layer.Invisible && (visibilityLayers == null || visibilityLayers.Count == 0 || RenderDrawing.IsLayerVisible(visibilityLayers, layer.sLayerName));
        }

        private string LayerName(PrimeContainer container, LayerContainer layer)
        {
            return (PCasLayer ? container.sName : layer.sLayerName).Replace(' ', '_');
        }
    }
}
