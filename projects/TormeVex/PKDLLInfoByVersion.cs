using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKDLLInfoByVersion
    {
        public int DLLPKVersion { get; set; }
        public int BrandID { get; set; }


    }
}
