using System.Collections.Generic;

namespace ZALDETIA.UserManagement
{
    /// <summary>A window store a user may choose as default.</summary>
    public class WindowStoreData
    {
        public int WindowStoreID { get; set; }
        public string WindowStoreName { get; set; }
        public string WindowStoreNumber { get; set; }
        public string City { get; set; }
    }

    public class WindowStoreDataList : List<WindowStoreData>
    {
    }
}
