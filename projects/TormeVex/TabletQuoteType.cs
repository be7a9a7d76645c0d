/*
 * Four tablet quote types, valued 0 to 3 in the order declared.
 */
namespace TormeVex
{
    public enum TabletQuoteType
    {
        DetailLineItem,
        LineGroup,
        ABTest,
        ExhibitProduction,

    }
}
