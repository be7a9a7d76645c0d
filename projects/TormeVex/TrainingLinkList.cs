/*
 * The list type of TrainingGroup.Links: a List of TrainingLink, nothing added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TrainingLinkList : List<TrainingLink>
    {
    }
}
