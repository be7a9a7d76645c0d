/*
 * A List of SalesRep that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class SalesRepList : List<SalesRep>
    {
    }
}
