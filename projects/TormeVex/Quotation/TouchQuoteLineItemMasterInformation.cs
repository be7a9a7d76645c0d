using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class TouchQuoteLineItemMasterInformation
    {
        public TouchQuoteLineItemMasterTakeoffDataList TakeoffData { get; set; }
        public TouchQuoteLineItemMasterTabletInformation TabletInformation { get; set; }
        public Guid AssessmentConfiguratorID { get; set; }
        public Guid AssessmentConfiguratorVersion { get; set; }
        public int AssessmentProductKnowledgeVer { get; set; }
        public int AssessmentBrandID { get; set; }
        public int AssessmentPKCultureID { get; set; }
        public byte[] AssessmentUnitConfigurationNative { get; set; }
        public AssessmentMismatchQuestionList AssessmentMismatches { get; set; }
        public byte[] AssessmentStackedUnitConfigurationNative { get; set; }
        public int ProductId { get; set; }
        public AssessmentGrid AssessmentGrid { get; set; }



    }
}
