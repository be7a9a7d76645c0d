/*
 * A list of client installer links with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientInstallersList : List<ClientInstallers>
    {
    }
}
