using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class LineLoadingOptions
    {
        public bool SkipLoadingUnitDrawings { get; set; }
        public bool LoadUnitConfigurations { get; set; }

    }
}
