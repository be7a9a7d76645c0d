using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TrainingGroup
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


        public int GroupID { get; set; }
        public int CustomGroupID { get; set; }
        public string Name { get; set; }
        public int? SortOrder { get; set; }
        public TrainingLinkList Links { get; set; }

    }
}
