// Stand-in for 178's PDF renderer (178_TalsaVel/src/AlveVioRenderPDF.cs stays out of the build: it
// runs a report of the local database through the report engine, whose export call, the local
// data access's report list and the drawing's render settings are in no part). It has the members
// 078's quote toolstrip calls; the export says that it can't run here.
using System;
using System.Collections.Generic;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace TalsaVel
{
    public class AlveVioRenderPDF
    {
        public AlveVioRenderPDF(clsApplicationObject appObject)
        {
        }

        public string ReportName { get; set; }

        public bool UseBorder { get; set; }

        public void ExportPdf(String fileName, clsQuotation quote, List<clsLineItemMaster> lineItemMasters)
        {
            throw new NotSupportedException("The PDF export of the drawings needs 178's report renderer, which is not built here.");
        }
    }
}
