/*
 * Tables for the project tree to join: Clients is 0, Contacts is 1.
 */
namespace TormeVex.Quotation
{
    public enum ProjectTreeJoinTables
    {
        Clients,
        Contacts,

    }
}
