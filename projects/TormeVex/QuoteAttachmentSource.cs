/*
 * Source of a quote attachment; the enum declares no named values.
 */
namespace TormeVex
{
    public enum QuoteAttachmentSource
    {
    }
}
