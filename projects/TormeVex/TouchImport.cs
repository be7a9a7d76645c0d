/*
 * An empty class: it declares no members and carries no data.
 */
namespace TormeVex
{
    public class TouchImport
    {
    }
}
