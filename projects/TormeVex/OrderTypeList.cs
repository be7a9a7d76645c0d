/*
 * A plain list of order types with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class OrderTypeList : List<OrderType>
    {
    }
}
