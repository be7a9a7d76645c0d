/*
 * Lists the CAD export formats with fixed integer values, including bordered and Studio PDF.
 */
using ZALDETIA.Controls.RenderControl.Primes;
using TormeVex;
using TormeVex.Quotation;

using ZALDETIA.ApplicationObject;

namespace TalsaVel
{
    public enum CADExportFileType : int
    {
        DXF = 0,
        PDF = 1,
        PDFWithBorder = 2,
        StudioPDF = 3
    }
}
