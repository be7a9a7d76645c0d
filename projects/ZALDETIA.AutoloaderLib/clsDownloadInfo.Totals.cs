namespace ZALDETIA.AutoloaderLib
{
    public partial class clsDownloadInfo
    {
        /// <summary>Kilobytes taken from the data cache and from the server in this run.</summary>
        public double TotalFilesKBFromCache { get; private set; }
        public double TotalFilesKBFromServer { get; private set; }

        /// <summary>Ends the timing of a chunk of the given size: as StopTimer, with the chunk's real size in the transfer rate.</summary>
        public void StopTimer(double kilobytes)
        {
            StopTimer();
            m_fCurrentAvgTransferRate += ((float)kilobytes / m_fTimeTickInSec - CHUNK_SIZE_KB / m_fTimeTickInSec) / 2;
            CalculateEstTimeLeft(m_fCurrentAvgTransferRate);
        }

        public void AddToTotalFilesKB(bool fromCache, double kilobytes)
        {
            if (fromCache)
                TotalFilesKBFromCache += kilobytes;
            else
                TotalFilesKBFromServer += kilobytes;
        }
    }
}
