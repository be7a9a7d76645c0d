using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TrainingGroup
    {
        public TrainingStatus Status { get; set; }


        public int GroupID { get; set; }
        public int CustomGroupID { get; set; }
        public string Name { get; set; }
        public int SortOrder { get; set; }
        public TrainingLinkList Links { get; set; }

    }
}
