using TormeVex;

namespace WeltaRia
{
    /// <summary>The PK DLL list of a test harness run (a negative PK version).</summary>
    public static class LoadTestHarnessPKDLLInfo
    {
        /// <summary>
        /// The list's serialization for the PK folder and version. Plainest body: nothing in the tree writes
        /// the test harness's list, so it is an empty list (the configurator's list is then emptied).
        /// </summary>
        public static string GetCurrentPKDLLList(string PKPath, int PKVersion)
        {
            return ModelData.ToXml(new PKDLLInfoByVersionList());
        }
    }
}
