/*
 * The list type of TrainingArea.Groups: a List of TrainingGroup, nothing added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TrainingGroupList : List<TrainingGroup>
    {
    }
}
