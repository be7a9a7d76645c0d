/*
 * Names a plain List of MullData, adding no members or behavior.
 */
using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    public class MullDataList : List<MullData>
    {
    }
}
