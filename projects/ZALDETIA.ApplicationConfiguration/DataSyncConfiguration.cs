using System.Collections.Generic;
using System;
namespace ZALDETIA.ApplicationConfiguration
{
    public partial class DataSyncConfiguration
    {


    }
}
