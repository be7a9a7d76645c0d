/*
 * HasData leaves the whole check to ModelData.HasData; MyBuildDataNative holds the my-build data
 * zipped.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class MyBuildInformation
    {
        public bool HasData()
        {
            return ModelData.HasData(this);
        }

        public Guid MyBuildLineID { get; set; }
        public byte[] MyBuildDataNative { get; set; }



    }
}
