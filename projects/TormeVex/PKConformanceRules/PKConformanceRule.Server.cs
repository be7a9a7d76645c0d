using System;
using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class PKConformanceRule
    {
        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void FillFromDataReader(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public int? ID { get; set; }
    }
}
