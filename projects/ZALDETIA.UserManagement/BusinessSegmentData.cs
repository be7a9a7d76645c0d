using System.Collections.Generic;

namespace ZALDETIA.UserManagement
{
    /// <summary>A business segment of the user's manufacturer.</summary>
    public class BusinessSegmentData
    {
        public int BusinessSegmentID { get; set; }
        public string BusinessSegmentName { get; set; }
    }

    public class BusinessSegmentDataList : List<BusinessSegmentData>
    {
    }
}
