using System.IO;
using System.Linq;

namespace TormeVex
{
	public static class FileSystemHelper
	{
		/// <summary>The name with each character that a file name may not hold replaced by an underscore.</summary>
		public static string CreateSafeFileSystemName(string Name)
		{
			char[] aInvalid = Path.GetInvalidFileNameChars().Union(new[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' }).ToArray();
			return new string(Name.Select(c => aInvalid.Contains(c) ? '_' : c).ToArray());
		}
	}
}
