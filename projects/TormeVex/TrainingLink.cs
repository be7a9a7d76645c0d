using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TrainingLink
    {
        public TrainingStatus Status { get; set; }


        public int LinkID { get; set; }
        public int CustomLinkID { get; set; }
        public string Name { get; set; }
        public string Link { get; set; }
        public int SortOrder { get; set; }

    }
}
