using System;

namespace WeltaRia.DaltaRix.Messages
{
    // Written from WeltaRia.ThreadManager's ThreadManager (its message processing thread's events).

    /// <summary>The progress callback a quote's download reports to, asked of the client for the quote; null for none.</summary>
    public delegate TormeVex.IASIProgressCallback4 RetrievesDownloadProgressCallback(Guid quoteID);

    /// <summary>Tells the client that the archive or restore of the quote failed, with the reason.</summary>
    public delegate void UpdateArchiveRestoreError(Guid quoteID, string errorMessage);
}
