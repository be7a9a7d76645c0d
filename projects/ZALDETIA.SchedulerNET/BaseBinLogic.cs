using System.Collections.Generic;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    public partial class BaseBinLogic
    {
        public virtual bool CreateBins(List<IViewTag> viewItems) { throw new System.NotImplementedException(); }
    }
}
