using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class DisplayFieldMetaDataList : List<DisplayFieldMetaData>
    {
    }
}
