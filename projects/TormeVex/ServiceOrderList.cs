/*
 * A list of service orders, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ServiceOrderList : List<ServiceOrder>
    {
    }
}
