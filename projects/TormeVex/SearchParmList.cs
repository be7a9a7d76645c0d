/*
 * A list of contact search fields, each a SearchParm column and value pair.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class SearchParmList : List<SearchParm> { }
}
