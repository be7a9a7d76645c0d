/*
 * A plain list of client contacts, adding no members of its own.
 */
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class ClientContactList : List<ClientContact>
    {
    }
}
