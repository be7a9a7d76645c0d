using System.Collections.Generic;
using System.IO;

namespace WeltaRia
{
    public partial class PKDataCache
    {
        /// <summary>
        /// Writes the cache's use records to a file (the PK test harness saves them on closing, as PKCacheMRU.dat
        /// beside the local database), in the layout PKCacheMRUInformation.LoadBinarySerializationFromFile reads:
        /// for windows, grille applications, grille patterns and PK libraries in turn, the count, then each
        /// record's ID, brand ID, MRU number and class name.
        /// </summary>
        public void Save(string FilePath)
        {
            using (BinaryWriter writer = new BinaryWriter(File.Create(FilePath)))
            {
                Write(writer, AllCachedWindows);
                Write(writer, AllCachedGrilleApps);
                Write(writer, AllCachedGrillePatterns);
                Write(writer, AllCachedPKLibraries);
            }
        }

        private static void Write<T>(BinaryWriter writer, List<T> lstAll) where T : CachedObjectMRU
        {
            writer.Write(lstAll.Count);
            foreach (T oMRU in lstAll)
            {
                writer.Write(oMRU.ID);
                writer.Write(oMRU.BrandID);
                writer.Write(oMRU.MRUNumber);
                writer.Write(oMRU.ClassName ?? string.Empty);
            }
        }
    }
}
