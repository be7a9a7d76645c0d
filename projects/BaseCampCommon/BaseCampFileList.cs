/*
 * A list of file records, filled by DataAccess.GetBaseCampFileList.
 */
using System.Collections.Generic;

namespace BaseCampCommon
{
    public class BaseCampFileList : List<BaseCampFile>
    {
    }
}
