/*
 * Tracks progress and an estimated time left for a download made of fixed 90 KB chunks. Initialize
 * sets the chunk count and a starting rate, then each chunk is timed with StartTimer and
 * StopTimer, which update a running average rate, the percent done and the time-left text.
 * AddBuffer and UpdatePercentCompleted share out a separate 10 percent for communication overhead,
 * on top of roughly 90 percent from chunks.
 */
using System;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Summary description for clsDownloadInfo.
	/// </summary>
	public partial class clsDownloadInfo
	{
        // Define the 90kb chunk downloaded
        private const int CHUNK_SIZE_KB = 90;
        /// <summary>
        /// Percent points kept for overhead steps; chunk progress is scaled so that it and this
        /// share together reach 100.
        /// </summary>
        private const int BUFFER = 10; // 10%: Holds communication info, effectively overhead
        private const int MAX_PCT = 100;

        private int     m_nBuffer;
        private int     m_nOverhead;
        /// <summary>
        /// Share of the buffer percent given to each overhead step, set by AddBuffer.
        /// </summary>
        private int     m_nBufferPct;
        /// <summary>
        /// Overhead steps done so far, compared with m_nBufferPctTotal to find the last one.
        /// </summary>
        private int     m_nBufferPctCounter;
        private int     m_nBufferPctTotal;
        private int     m_nPctCompleted;
        /// <summary>
        /// Buffer percent earned so far, from 0 up to BUFFER; StopTimer adds it back onto chunk
        /// progress so it is kept.
        /// </summary>
        private int     m_nPctCompletedBuffer;

        private int     m_nEstTimeLeft;

        private string  m_sEstTimeLeft;
        
        private int     m_nTotalFileKB;
        private int     m_nTotalFileChunks;
        private int     m_nDownloadedFileChunks;

        private float   m_fLastAvgTransferRate;
        private float   m_fCurrentAvgTransferRate;

        // Timer to determine download speed
        System.DateTime m_dtStart;
        /// <summary>
        /// Whole seconds of the last timed chunk, held as a float for the rate division.
        /// </summary>
        float           m_fTimeTickInSec;

        /// <summary>
        /// Constructor
        /// </summary>
		public clsDownloadInfo()
		{
            m_nBuffer = 0;
            m_nOverhead = 0;
            m_nTotalFileKB = 0;
            m_nTotalFileChunks = 0;
            m_fLastAvgTransferRate = 0;

            m_nBufferPct = 0;
            m_nBufferPctCounter = 0;
            m_nBufferPctTotal = 0;
            m_nPctCompleted = 0;
            m_nPctCompletedBuffer = 0;

            m_nEstTimeLeft = 0;
            m_sEstTimeLeft = "";

            m_nDownloadedFileChunks = 0;
            m_fCurrentAvgTransferRate = 0;
            
            m_fTimeTickInSec = 0;
		}

        /// <summary>
        /// Takes a rate from earlier so an estimate exists before any chunk has been timed.
        /// </summary>
        public void Initialize(int totalFileChunks, int overhead, int buffer, float avgTransferRate)
        {
            m_nBuffer = buffer;
            m_nOverhead = overhead;
            m_nTotalFileChunks = totalFileChunks;
            m_fLastAvgTransferRate = avgTransferRate;

            CalculateEstTimeLeft(m_fLastAvgTransferRate);
        }

        /// <summary>
        /// Start the timer for each download
        /// </summary>
        public void StartTimer()
        {
            m_fTimeTickInSec = 0;
            m_dtStart = System.DateTime.Now;
        }

        public void StopTimer()
        {
            System.DateTime dtStop = System.DateTime.Now;

            TimeSpan tsElapsed = dtStop - m_dtStart;
            
            // The cast truncates to whole seconds, so a 2.9 second chunk counts as 2.
            m_fTimeTickInSec = (int)tsElapsed.TotalSeconds;
            
            // Chunks under one second count as one, which keeps the rate division from dividing by
            // zero.
            if (m_fTimeTickInSec == 0)
            {
                m_fTimeTickInSec = 1;
            }

            float fTransferRate = CHUNK_SIZE_KB / m_fTimeTickInSec;

            // Averages the old value with the newest rate, so each new chunk weighs half; as the
            // field starts at 0, a first 3 second chunk (30 KB/s) gives 15.
            m_fCurrentAvgTransferRate = (m_fCurrentAvgTransferRate + fTransferRate) / 2;

            m_nDownloadedFileChunks++;

            // Times 1000 over 11 per chunk maps all chunks to about 90 percent; with 10 chunks and
            // 5 done, 5000 / 110 gives 45 in integer division.
            int nPct = (m_nDownloadedFileChunks * 1000) / (m_nTotalFileChunks * (BUFFER + 1));

            m_nPctCompleted = nPct + m_nPctCompletedBuffer;
            if (m_nPctCompleted > MAX_PCT)
            {
                m_nPctCompleted = MAX_PCT;
            }

            CalculateEstTimeLeft(m_fCurrentAvgTransferRate);
        }

        public void AddBuffer()
        {
            m_nBufferPctTotal++;
            // Integer share, so 3 steps give 10 / 3 = 3 each and 11 or more steps give 0.
            m_nBufferPct = BUFFER / m_nBufferPctTotal;
        }

        public void UpdatePercentCompleted()
        {
            m_nBufferPctCounter++;
            int nPrevPctCompletedBuffer = m_nPctCompletedBuffer;

            // On the final buffer step the value is set to the full buffer, which adds the
            // remainder instead of another share.
            if (m_nBufferPctCounter == m_nBufferPctTotal)
            {
                m_nPctCompletedBuffer = BUFFER;
            }
            else
            {
                m_nPctCompletedBuffer += m_nBufferPct;
            }

            // Only the change is added, so with 3 steps progress gains 3, 3 and then 4 points.
            m_nPctCompleted += m_nPctCompletedBuffer - nPrevPctCompletedBuffer;
            if (m_nPctCompleted > MAX_PCT)
            {
                m_nPctCompleted = MAX_PCT;
            }
        }

        public string EstTimeLeft
        {
            get { return m_sEstTimeLeft; }
        }

        public int PercentCompleted
        {
            get { return m_nPctCompleted; }
        }

        public float LastAvgTransferRate
        {
            get { return m_fLastAvgTransferRate; }
        }

        public float CurrentAvgTransferRate
        {
            get { return m_fCurrentAvgTransferRate; }
        }


        #region Private Methods

        private void CalculateEstTimeLeft(float transferRate)
        {
            // Remaining chunks times 90 KB, turned positive below when more chunks were counted
            // than the total.
            m_nTotalFileKB = ((m_nTotalFileChunks - m_nDownloadedFileChunks) * CHUNK_SIZE_KB);

            if (m_nTotalFileKB < 0)
            {
                m_nTotalFileKB = m_nTotalFileKB * -1;
            }

            // The rate is in KB per second, so this gives seconds left, truncated to an int.
            m_nEstTimeLeft = (int)(m_nTotalFileKB / transferRate);

            UpdateEstTimeLeft();
        }

        private void UpdateEstTimeLeft()
        {
            // Splits seconds into parts: 3725 gives 1 hr 2 min 5 sec; hours and minutes are left
            // out when zero, seconds are always shown.
            int nHr = (int)(m_nEstTimeLeft / 3600);
            int nRemaining = m_nEstTimeLeft % 3600;
            int nMin = (int)(nRemaining / 60);
            nRemaining = nRemaining % 60;
            int nSec = nRemaining;
   
            m_sEstTimeLeft = "";
            
            if (nHr > 0)
            {
                m_sEstTimeLeft = nHr.ToString() + " hr ";
            }

            if (nMin > 0)
            {
                m_sEstTimeLeft += nMin.ToString() + " min ";
            }

            m_sEstTimeLeft += nSec.ToString() + " sec";
        }
        #endregion
	}
}
