/*
 * A plain List of TouchTime, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TouchTimeList : List<TouchTime>
    {
    }
}
