// Stand-in for the RaptorDB key-value store (not served): the members WeltaRia.Data and the editor call. A
// store is one file (the given path + ".rdb") of keys and byte values, read when it opens and
// written back by Shutdown or Dispose unless it was opened read-only.
using System;
using System.Collections.Generic;
using System.IO;

namespace RaptorDB
{
    /// <summary>A store of byte values by key, kept in one file.</summary>
    public class RaptorDB<T> : IDisposable
    {
        private readonly Dictionary<string, byte[]> m_dctValues = new Dictionary<string, byte[]>();
        private readonly string m_sFile;
        private readonly bool m_bReadOnly;
        private bool m_bDirty;

        protected RaptorDB(string path, bool readOnly)
        {
            m_sFile = path.Replace('\\', Path.DirectorySeparatorChar) + ".rdb";
            m_bReadOnly = readOnly;
            if (File.Exists(m_sFile))
            {
                using (BinaryReader reader = new BinaryReader(File.OpenRead(m_sFile)))
                {
                    int count = reader.ReadInt32();
                    for (int i = 0; i < count; i++)
                    {
                        string key = reader.ReadString();
                        m_dctValues[key] = reader.ReadBytes(reader.ReadInt32());
                    }
                }
            }
        }

        /// <summary>Opens the store at path; allowDuplicates is not kept (a key holds one value).</summary>
        public static RaptorDB<T> Open(string path, bool allowDuplicates)
        {
            return new RaptorDB<T>(path, false);
        }

        public static RaptorDB<T> Open(string path, bool allowDuplicates, bool readOnly)
        {
            return new RaptorDB<T>(path, readOnly);
        }

        public bool Get(T key, out byte[] value)
        {
            return m_dctValues.TryGetValue(Convert.ToString(key), out value);
        }

        public void Set(T key, byte[] value)
        {
            if (m_bReadOnly)
            {
                throw new InvalidOperationException("The store is open read-only: " + m_sFile);
            }
            m_dctValues[Convert.ToString(key)] = value;
            m_bDirty = true;
        }

        /// <summary>Writes the store back to its file.</summary>
        public void Shutdown()
        {
            if (!m_bDirty || m_bReadOnly)
            {
                return;
            }
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(m_sFile)));
            using (BinaryWriter writer = new BinaryWriter(File.Create(m_sFile)))
            {
                writer.Write(m_dctValues.Count);
                foreach (KeyValuePair<string, byte[]> entry in m_dctValues)
                {
                    writer.Write(entry.Key);
                    writer.Write(entry.Value.Length);
                    writer.Write(entry.Value);
                }
            }
            m_bDirty = false;
        }

        public void Dispose()
        {
            Shutdown();
        }
    }

    /// <summary>A store of byte values by text key.</summary>
    public abstract class ARaptorDBString : RaptorDB<string>
    {
        protected ARaptorDBString(string path, bool readOnly) : base(path, readOnly)
        {
        }

        /// <summary>Stores a text value (as UTF-8).</summary>
        public void Set(string key, string value)
        {
            Set(key, System.Text.Encoding.UTF8.GetBytes(value));
        }
    }

    /// <summary>A store of byte values by text key of up to 32-bit hashed length.</summary>
    public class RaptorDBString32 : ARaptorDBString
    {
        public RaptorDBString32(string path, bool saveOnExit, bool readOnly) : base(path, readOnly)
        {
        }

        public RaptorDBString32(string path, bool saveOnExit, bool multiThreaded, bool readOnly) : base(path, readOnly)
        {
        }
    }
}
