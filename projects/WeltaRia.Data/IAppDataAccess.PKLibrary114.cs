using System.Collections;

namespace WeltaRia.Data
{
    /// <summary>What PK library 114's window set setup reads through the application's data access, and both data accesses hold.</summary>
    public partial interface IAppDataAccess
    {
        /// <summary>The vertical mulls of a window set that many wide and high.</summary>
        object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh);

        /// <summary>A new common, set up with the data access's settings and objects.</summary>
        object GetCommonObject();

        /// <summary>Every window set (WindowSetInfo).</summary>
        ArrayList GetAllWindowsets();
    }
}
