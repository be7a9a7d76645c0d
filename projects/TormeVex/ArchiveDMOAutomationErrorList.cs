/*
 * A list type for ArchiveDMOAutomationError items that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ArchiveDMOAutomationErrorList : List<ArchiveDMOAutomationError>
    {
    }
}
