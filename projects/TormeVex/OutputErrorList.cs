/*
 * A plain list of OutputError objects with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class OutputErrorList : List<OutputError>
    {
    }
}
