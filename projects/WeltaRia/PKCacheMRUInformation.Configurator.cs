using System.Collections.Generic;
using System.IO;
using TormeVex;

namespace WeltaRia
{
    public partial class PKCacheMRUInformation
    {
        /// <summary>
        /// Reads the use records of a file: for windows, grille applications, grille patterns and
        /// PK libraries in turn, the count, then each record's ID, brand ID, MRU number and class
        /// name. The records of an excluded kind are skipped.
        /// </summary>
        public void LoadBinarySerializationFromFile(string FilePath, List<PKDLLTypes> Exclusions)
        {
            using (BinaryReader reader = new BinaryReader(File.OpenRead(FilePath)))
            {
                Read(reader, WindowMRUInfo, PKDLLTypes.Window, Exclusions);
                Read(reader, GrilleAppMRUInfo, PKDLLTypes.GrilleApp, Exclusions);
                Read(reader, GrillePatternMRUInfo, PKDLLTypes.GrillePattern, Exclusions);
                Read(reader, PKLibraryMRUInfo, PKDLLTypes.PKLibrary, Exclusions);
            }
        }

        private static void Read(BinaryReader reader, CachedObjectMRUList list, PKDLLTypes DLLType, List<PKDLLTypes> Exclusions)
        {
            int count = reader.ReadInt32();
            for (int i = 0; i < count; i++)
            {
                CachedObjectMRU oMRU = new CachedObjectMRU { ID = reader.ReadInt32(), BrandID = reader.ReadInt32(), MRUNumber = reader.ReadInt32(), ClassName = reader.ReadString() };
                if (Exclusions == null || !Exclusions.Contains(DLLType))
                {
                    list.Add(oMRU);
                }
            }
        }
    }
}
