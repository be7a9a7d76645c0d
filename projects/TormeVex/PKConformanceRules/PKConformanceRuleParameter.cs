using System.Collections.Generic;
using System;
namespace TormeVex.PKConformanceRules
{
    public partial class PKConformanceRuleParameter
    {
        public string Name { get; set; }
        public decimal Value { get; set; }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void FillFromDataReader(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

    }
}
