using System.IO;
using TormeVex;

namespace WeltaRia
{
    /// <summary>The PK DLL list of a test harness run (a negative PK version).</summary>
    public static class LoadTestHarnessPKDLLInfo
    {
        /// <summary>
        /// The list's serialization for the PK folder and version: the brands' PK_DLLList files in the folder and its
        /// brands' folders, which the configurator reads for a versioned PK in its version's folder (GetPKDLLInfo).
        /// </summary>
        public static string GetCurrentPKDLLList(string PKPath, int PKVersion)
        {
            PKDLLInfoByVersionList list = new PKDLLInfoByVersionList();
            if (Directory.Exists(PKPath))
            {
                foreach (string file in Directory.GetFiles(PKPath, "PK_DLLList_*.dat", SearchOption.AllDirectories))
                {
                    list.LoadBinarySerialization(File.ReadAllBytes(file));
                }
            }
            return ModelData.ToXml(list);
        }
    }
}
