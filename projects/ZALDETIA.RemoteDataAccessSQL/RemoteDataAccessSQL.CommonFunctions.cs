using System.Collections.Generic;
using System;
namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL
    {

        /// <summary>The helpers the remoting sinks share.</summary>
        public static class CommonFunctions
        {
            /// <summary>All of the stream's remaining data.</summary>
            public static byte[] ReadFully(System.IO.Stream stream)
            {
                using (System.IO.MemoryStream buffer = new System.IO.MemoryStream())
                {
                    stream.CopyTo(buffer);
                    return buffer.ToArray();
                }
            }
        }

    }
}
