/*
 * Carries a source and a destination DateTime, set once in the constructor and afterwards readable
 * only through getters.
 */
using System;

namespace ZALDETIA.WinControls.Utils
{
	public class CellDragEventArgs : System.EventArgs
	{
		private DateTime sourceDate;
		private DateTime destinationDate;

		/// <summary>
		/// Stores both dates without checks, so the source may come after the destination.
		/// </summary>
		public CellDragEventArgs(DateTime source, DateTime destination)
		{
			sourceDate = source;
			destinationDate = destination;
		}

		public DateTime SourceDateTime
		{
			get{ return sourceDate; }
		}
		public DateTime DestinationDateTime
		{
			get { return destinationDate; }
		}
	}
}
