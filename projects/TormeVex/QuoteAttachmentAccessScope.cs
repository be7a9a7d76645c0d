/*
 * Access scope for a quote attachment; the enum declares no named values.
 */
namespace TormeVex
{
    public enum QuoteAttachmentAccessScope
    {
    }
}
