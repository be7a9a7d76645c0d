/*
 * Kinds of quote: two-step, service or return display; TwoStep is 0.
 */
namespace TormeVex
{
    public enum QuoteType
    {
        TwoStep,
        Service,
        ReturnDisplay,
    }
}
