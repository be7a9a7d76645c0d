/*
 * A plain List of TouchTimeData, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TouchTimeDataList : List<TouchTimeData>
    {
    }
}
