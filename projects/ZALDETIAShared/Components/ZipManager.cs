using System;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.Text;
using ZALDETIAShared.BLL;

namespace ZALDETIAShared.Components
{
	/// <summary>
	/// Compresses the strings and data sets that travel between the remoting client and
	/// EldaRix.DbConnect (deflate over UTF-8 text), and expands them on the other side.
	/// </summary>
	public class ZipManager
	{
		/// <summary>
		/// Compresses a string; originalSize receives its size in bytes before compression.
		/// </summary>
		public byte[] CompressString(string input, ref int originalSize)
		{
			byte[] data = Encoding.UTF8.GetBytes(input);
			originalSize = data.Length;
			using (MemoryStream ms = new MemoryStream())
			{
				using (DeflateStream zip = new DeflateStream(ms, CompressionMode.Compress))
					zip.Write(data, 0, data.Length);
				return ms.ToArray();
			}
		}

		/// <summary>
		/// Expands what CompressString gave, originalSize being the size it reported.
		/// </summary>
		public string DecompressString(byte[] input, int originalSize)
		{
			byte[] data = new byte[originalSize];
			using (DeflateStream zip = new DeflateStream(new MemoryStream(input), CompressionMode.Decompress))
			{
				int read = 0, n;
				while (read < originalSize && (n = zip.Read(data, read, originalSize - read)) > 0)
					read += n;
				return Encoding.UTF8.GetString(data, 0, read);
			}
		}

		/// <summary>
		/// Compresses a data set with its schema; a null data set (a failed query) gives null.
		/// </summary>
		public DataSetObj CompressDataSet(DataSet ds)
		{
			if (ds == null)
				return null;
			StringWriter writer = new StringWriter();
			ds.WriteXml(writer, XmlWriteMode.WriteSchema);
			DataSetObj obj = new DataSetObj();
			obj.Data = CompressString(writer.ToString(), ref obj.OriginalSize);
			return obj;
		}

		/// <summary>
		/// Rebuilds the data set that CompressDataSet compressed; null gives null.
		/// </summary>
		public DataSet DecompressDataSet(DataSetObj obj)
		{
			if (obj == null)
				return null;
			DataSet ds = new DataSet();
			ds.ReadXml(new StringReader(DecompressString(obj.Data, obj.OriginalSize)), XmlReadMode.ReadSchema);
			return ds;
		}
	}
}
