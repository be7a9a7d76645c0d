/*
 * A named list of Applications records; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ApplicationsList : List<Applications>
    {
    }
}
