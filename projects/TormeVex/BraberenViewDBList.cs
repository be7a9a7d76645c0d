/*
 * A list of stored view rows that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class BraberenViewDBList : List<BraberenViewDB>
    {
    }
}
