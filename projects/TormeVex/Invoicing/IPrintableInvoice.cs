/*
 * Declares no members; Invoice implements it.
 */
namespace TormeVex.Invoicing
{
    public interface IPrintableInvoice
    {
    }
}
