using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A guided product selection mapping to a window set.</summary>
    public class GpsWindowSetMapping
    {

        public HashSet<Guid> AnswerIDs { get; set; }

        public int BrandProductTreeNodeID { get; set; }

        public int SeriesFamilyID { get; set; }

        public int WindowSetID { get; set; }
    }
}
