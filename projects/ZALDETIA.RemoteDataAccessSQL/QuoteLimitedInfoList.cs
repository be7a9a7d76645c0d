using System.Collections.Generic;

namespace ZALDETIA.IDataAccess
{
    public class QuoteLimitedInfoList : List<QuoteLimitedInfo>
    {
    }
}
