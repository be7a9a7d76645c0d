using System;

namespace WeltaRia.BaseCampDealerIntegration
{
    /// <summary>
    /// Custom field to export
    /// </summary>
    class BaseCampDealerIntegrationCustomField
    {
        /// <summary>
        /// Type
        /// </summary>
        public BaseCampDealerIntegrationCustomFieldTypes FieldType;
        /// <summary>
        /// Index (order)
        /// </summary>
        public int Index;
    }
}
