using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class LimitedActionsList : List<LimitedActions>
    {
    }
}
