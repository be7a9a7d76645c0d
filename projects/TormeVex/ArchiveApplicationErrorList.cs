/*
 * A named list of ArchiveApplicationError records, with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ArchiveApplicationErrorList : List<ArchiveApplicationError>
    {
    }
}
