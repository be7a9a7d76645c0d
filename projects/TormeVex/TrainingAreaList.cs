/*
 * A plain List of TrainingArea, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TrainingAreaList : List<TrainingArea>
    {
    }
}
