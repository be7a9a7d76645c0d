/*
 * Holds a line's touch quote data: assessment mismatches, grid and unit configurations (as text
 * and as bytes), takeoff data and tablet details. Its Has methods report which parts hold data;
 * HasData passes this whole object to ModelData.HasData, and HasAssessmentGrid passes only the
 * grid.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class TouchQuoteLineItemMasterInformation
    {
        /// <summary>
        /// Starts as an empty list, so HasAssessmentMismatches can read Count on a new object
        /// without a null check.
        /// </summary>
        public AssessmentMismatchQuestionList AssessmentMismatches { get; set; } = new AssessmentMismatchQuestionList();
        public AssessmentGrid AssessmentGrid { get; set; } = new AssessmentGrid();
        public string CustomLineName { get; set; }
        public int SecondMeasureStatus { get; set; }
        public string AssessmentUnitConfiguration { get; set; }
        public string AssessmentStackedUnitConfiguration { get; set; }

        public bool HasData()
        {
            return ModelData.HasData(this);
        }

        public bool HasAssessmentUnitConfiguration()
        {
            // Null and empty text both count as no configuration.
            return !string.IsNullOrEmpty(AssessmentUnitConfiguration);
        }

        public bool HasAssessmentStackedUnitConfiguration()
        {
            return !string.IsNullOrEmpty(AssessmentStackedUnitConfiguration);
        }

        public bool HasAssessmentMismatches()
        {
            return AssessmentMismatches.Count > 0;
        }

        public bool HasAssessmentGrid()
        {
            return ModelData.HasData(AssessmentGrid);
        }

        /// <summary>
        /// TakeoffData has no initializer, so it is null until set, unlike the assessment list and
        /// grid.
        /// </summary>
        public TouchQuoteLineItemMasterTakeoffDataList TakeoffData { get; set; }
        public TouchQuoteLineItemMasterTabletInformation TabletInformation { get; set; }
        public Guid AssessmentConfiguratorID { get; set; }
        public Guid AssessmentConfiguratorVersion { get; set; }
        public int AssessmentProductKnowledgeVer { get; set; }
        public int AssessmentBrandID { get; set; }
        public int AssessmentPKCultureID { get; set; }
        public byte[] AssessmentUnitConfigurationNative { get; set; }
        public byte[] AssessmentStackedUnitConfigurationNative { get; set; }
        public int ProductId { get; set; }



    }
}
