using System.Collections;

namespace WeltaRia
{
    public abstract partial class AVSAObject
    {
        /// <summary>The messages a PK script object queues to be mailed with the line (the configurator gathers them after pricing).</summary>
        public ArrayList EmailMessages { get; } = new ArrayList();

        /// <summary>A hash code of a text that stays the same from run to run (standards keep it).</summary>
        public static int StableHashCode(string text)
        {
            using (var md5 = System.Security.Cryptography.MD5.Create())
            {
                return System.BitConverter.ToInt32(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)), 0);
            }
        }
    }
}
