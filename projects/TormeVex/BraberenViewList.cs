/*
 * A list of view definitions that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class BraberenViewList : List<BraberenView>
    {
    }
}
