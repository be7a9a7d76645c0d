/*
 * A plain list of test attributes with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestAttributeList : List<PKTestAttribute>
    {
    }
}
