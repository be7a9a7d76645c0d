/*
 * A plain list of PK tests with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestList : List<PKTest>
    {
    }
}
