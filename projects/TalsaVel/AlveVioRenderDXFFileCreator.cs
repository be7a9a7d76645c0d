/*
 * Writes rendered drawing primes to DXF files. They are written either to one file the user picks
 * in a save dialog, or to one file per quotation line item named after a base file name. Both
 * public paths reach the private CreateDXFFile. That method configures an AlveVioRenderDXF
 * renderer, renders either every layer or a filtered layer list, and writes the text to the given
 * stream. The StreamWriter used there closes that stream when it is disposed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

using TormeVex.Quotation;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;

namespace TalsaVel
{
    public static class AlveVioRenderDXFFileCreator
    {
        /// <summary>
        /// The dialog opens the stream, and the private overload closes it after writing. No
        /// quotation or line item is passed, so both are null.
        /// </summary>
        public static void CreateDXFFile(PrimeContainerList primeContainers, ArrayList visibilityLayers, bool useBorder)
        {
            string fileName = string.Empty;
            Stream fileStream = null;

            if (AlveVioExportCADHelper.OpenSaveFileDialog(out fileName, out fileStream, true, CADExportFileType.DXF) == DialogResult.OK)
            {
                CreateDXFFile(primeContainers, visibilityLayers, null, null, useBorder, fileStream);
            }
        }

        /// <summary>
        /// A null or empty fileName does nothing. Each line item whose primes deserialize to
        /// non-null gets its own file, named as the base name, then the item Number, then the
        /// extension. For example, "C:\out\plan.dxf" with Number 3 gives "C:\out\plan3.dxf".
        /// </summary>
        public static void CreateDXFFiles(clsQuotation quote, List<clsLineItemMaster> lineItemMasters, bool useBorder, string fileName)
        {
            if (string.IsNullOrEmpty(fileName) == false)
            {
                string directoryName = Path.GetDirectoryName(fileName);
                string extension = Path.GetExtension(fileName);
                string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(fileName);
                foreach (clsLineItemMaster lineItemMaster in lineItemMasters)
                {
                    ArrayList oAL = new PrimeConverter().ConvertStreamToPrimes(lineItemMaster.SerializedDrawingPrimes);
                    if (oAL != null)
                    {
                        PrimeContainerList primeContainers = new PrimeContainerList(oAL as ICollection);

                        // The layer list holds each visible layer once, matched by name with
                        // HasLayer. Layers marked Invisible are left out.
                        ArrayList visibilityLayers = new ArrayList();
                        foreach (PrimeContainer primeContainer in primeContainers as ArrayList)
                        {
                            foreach (LayerContainer layer in primeContainer.oLayers)
                            {
                                if (!HasLayer(visibilityLayers, layer.sLayerName) && (layer.Invisible == false))
                                {
                                    LayerTag layerTag = new LayerTag(layer.sDisplayName, layer.sLayerName, true);
                                    visibilityLayers.Add(layerTag);
                                }
                            }
                        }

                        if (primeContainers != null)
                        {
                            // File.Create overwrites any existing file of the same name.
                            using (FileStream fileStream = File.Create(Path.Combine(directoryName, String.Format("{0}{1}{2}", fileNameWithoutExtension, lineItemMaster.Number.ToString(), extension))))
                            {
                                CreateDXFFile(primeContainers, visibilityLayers, quote, lineItemMaster, true, fileStream);
                                fileStream.Close();
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// A null stream writes nothing. After a write, the stream is closed because the
        /// StreamWriter is disposed.
        /// </summary>
        static private void CreateDXFFile(PrimeContainerList primeContainers, ArrayList visibilityLayers, clsQuotation quote, clsLineItemMaster lineItemMaster, bool useBorder, Stream DXFStream)
        {
            try
            {
                if (DXFStream != null)
                {
                    AlveVioRenderDXF oRPDXF = new AlveVioRenderDXF(primeContainers, quote, lineItemMaster, useBorder);
                    oRPDXF.SaveLayerInfo = false;
                    oRPDXF.ExportDimensionLine = true;
                    oRPDXF.PCasLayer = false;
                    oRPDXF.ExportPolylineAsLineArcs = false;

                    // Rendering is filtered only if at least one tag has fVisible false. An empty
                    // list, or one where every tag is visible, renders all primes.
                    bool visible = true;
                    for (int i = 0; i < visibilityLayers.Count; i++)
                    {
                        if (((LayerTag)visibilityLayers[i]).fVisible == false)
                        {
                            visible = false;
                            break;
                        }
                    }

                    string dxf = "";
                    if (visible == true)
                    {
                        dxf = oRPDXF.DrawPrimesDXF();
                    }
                    else
                    {
                        dxf = oRPDXF.DrawPrimesDXF(visibilityLayers);
                    }
                    
                    using (StreamWriter oSWx = new StreamWriter(DXFStream))
                    {
                        oSWx.Write(dxf);
                        oSWx.Close();
                    }
                }
            }
            catch
            {
                // Exceptions pass to the caller with their original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Does a linear, case-sensitive search by sName. Each element is cast to LayerTag, so the
        /// list must hold only LayerTag objects.
        /// </summary>
        static private bool HasLayer(ArrayList oAL, string sName)
        {
            bool fHasLayer = false;
            foreach (object obj in oAL)
            {
                LayerTag oLT = (LayerTag)obj;
                if (oLT.sName == sName)
                {
                    fHasLayer = true;
                    break;
                }
            }
            return fHasLayer;
        }
    }
}
