/*
 * A plain list of SqlSearch items with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex.NameValue
{
    public class SqlSearchList : List<SqlSearch>
    {
    }
}
