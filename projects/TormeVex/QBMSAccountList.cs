/*
 * A plain List of QBMSAccount that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QBMSAccountList : List<QBMSAccount>
    {
    }
}
