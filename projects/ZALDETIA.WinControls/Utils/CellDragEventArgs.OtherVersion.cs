/*
 * Carries a source and a destination date and time for a cell drag event. Both are set once by the
 * constructor and can only be read afterwards.
 */
using System;

namespace ZALDETIA.WinControls.Utils
{

	public class CellDragEventArgs : EventArgs 
	{
		private System.DateTime sourceDate;
		private System.DateTime destinationDate;

		public CellDragEventArgs(System.DateTime source, System.DateTime destination)
		{
			this.sourceDate = source;
			this.destinationDate  = destination;
		}


		public System.DateTime SourceDateTime{ get{ return sourceDate;}}
		public System.DateTime DestinationDateTime{ get{ return destinationDate;}}
	}
}
