using System.IO;

namespace TormeVex
{
    public partial class PKDLLInfoByVersionList
    {
        /// <summary>Adds the entries of one brand's list.</summary>
        public void AddBrand(PKDLLInfoByVersionList BrandList)
        {
            foreach (PKDLLInfoByVersion oInfo in BrandList)
            {
                Add(oInfo);
            }
        }

        /// <summary>
        /// Adds the entries of a brand's PK_DLLList file: the count, then each entry's kind, ID,
        /// brand ID, base and versioned DLL names and PK version.
        /// </summary>
        public void LoadBinarySerialization(byte[] data)
        {
            using (BinaryReader reader = new BinaryReader(new MemoryStream(data)))
            {
                int count = reader.ReadInt32();
                for (int i = 0; i < count; i++)
                {
                    Add(new PKDLLInfoByVersion
                    {
                        PKDLLType = (PKDLLTypes)reader.ReadInt32(),
                        ID = reader.ReadInt32(),
                        BrandID = reader.ReadInt32(),
                        BaseDLLName = reader.ReadString(),
                        VersionedDLLName = reader.ReadString(),
                        DLLPKVersion = reader.ReadInt32()
                    });
                }
            }
        }
    }
}
