using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TrainingArea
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


        public int AreaID { get; set; }
        public int CustomAreaID { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }
        public int? SortOrder { get; set; }
        public TrainingGroupList Groups { get; set; }

    }
}
