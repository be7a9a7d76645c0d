using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TrainingLink
    {
        public bool HasData()
        {
            return ModelData.HasData(this);
        }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void SetStandardData(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void SetCustomData(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public TrainingStatus Status { get; set; }


        public int LinkID { get; set; }
        public int CustomLinkID { get; set; }
        public string Name { get; set; }
        public string Link { get; set; }
        public int? SortOrder { get; set; }

    }
}
