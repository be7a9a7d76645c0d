/*
 * A plain list of test case results with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestCaseResultsList : List<PKTestCaseResults>
    {
    }
}
