/*
 * Lists the kinds of PK: production line, public test, internal, internal test and customer.
 */
namespace TormeVex
{
    public enum PKTypes
    {
        ProdLine,
        PublicTest,
        Internal,
        InternalTest,
        Customer,

    }
}
