namespace Valdezo.Glib.Grid
{
	/// <summary>
	/// Summary description for MajorGrid.
	/// </summary>
	#region MajorGrid Class
	public sealed class MajorGrid : Grid
	{
		public MajorGrid()
		{
		}
	}
	#endregion
}
