/*
 * Names background jobs as a flags enumeration, each with its own power-of-two bit, so several can
 * be combined with bitwise OR into one value and tested with AND or HasFlag.
 */
using System;

namespace WeltaRia.ThreadManager
{
    [Flags()]
    public enum BraberenBackgroundThreads
    {
        /// <summary>
        /// Zero means no job selected; HasFlag(None) is true for every value, so compare with
        /// equality instead.
        /// </summary>
        None = 0x0,
        Preload = 0x1,
        PKCache = 0x2,
        DownloadMessages = 0x4,
        UploadQuotes = 0x8,
        CacheQuotes = 0x10,
        DeleteLocalQuotes = 0x20,
        ProcessMessages = 0x40,
        DisplayUnreadMessageCount = 0x80,
        TerminalServicesMaintenanceWatcher = 0x100,
        PerformanceData = 0x200,
        NetworkMonitor = 0x400,
        ApplicationVersionMonitor = 0x800,
        ApplicationTraining = 0x1000,
        LogTerminalSessionInfo = 0x2000,
        DisplayQuote = 0x4000,
        CatalogVersionMonitor = 0x8000,
        LoadTranslationsData = 0x10000,
        /// <summary>
        /// The next member would take bit 0x40000.
        /// </summary>
        LocalSynchronizationMonitor = 0x20000,        
    }
}
