/*
 * Holds fixed English message texts for saving and copying quotes and line items, each a get-only
 * static property that returns a constant string.
 */
namespace ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources
{
    /// <summary>The server data access's texts.</summary>
    public static class Strings
    {
        public static string QuoteArchivedExceptionMessage
        {
            // The {0} item is a composite format placeholder, so this text has to go through a
            // format call with the archive date before it is shown.
            get { return "The quote was archived on {0} and can't be saved."; }
        }

        public static string QuoteSaveExceptionMessage
        {
            get { return "The quote could not be saved."; }
        }

        public static string LineItemCopiedFrom
        {
            get { return "Line item copied from quote {0}"; }
        }

        public static string LineItemCopiedFromUnsavedQuote
        {
            get { return "Line item copied from an unsaved {0}"; }
        }

        public static string QuoteCopiedFromUnsavedQuote
        {
            get { return "Copied from an unsaved {0}"; }
        }

        public static string QuoteCopiedFrom
        {
            get { return "Quote copied from quote {0}"; }
        }
    }
}
