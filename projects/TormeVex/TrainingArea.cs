using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TrainingArea
    {
        public TrainingStatus Status { get; set; }


        public int AreaID { get; set; }
        public int CustomAreaID { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }
        public int SortOrder { get; set; }
        public TrainingGroupList Groups { get; set; }

    }
}
