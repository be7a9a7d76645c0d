namespace WeltaRia.PKLibrary
{
	// TaldaNix_2020's mull charge calls this helper, which none of its pieces holds; it is the one
	// its 2021 successor (TaldaNix_2021) keeps.
	public partial class TaldaNix_2020
	{
		/// <summary>
		/// True when oMull is the first flush mull of its sub mull group: the first perpendicular
		/// "Flush Mull" of width 72 or less, or, when the group has none, the first wider one.
		/// </summary>
		private bool IsFirstForgentFlushMull(VSACommon oCommon, Mull oMull)
		{
			Window window = null;
			if (oMull.TopWindows.Count > 0) window = (Window)oMull.TopWindows[0];
			else if (oMull.BottomWindows.Count > 0) window = (Window)oMull.BottomWindows[0];
			else if (oMull.LeftWindows.Count > 0) window = (Window)oMull.LeftWindows[0];
			else if (oMull.RightWindows.Count > 0) window = (Window)oMull.RightWindows[0];
			if (window == null) return false;

			Mull smallestFlushMull = null, largestFlushMull = null;
			MullHelpers.SubMullGroup smg = MullHelpers.GetSMGFromWindow(window);
			if (smg.Mulls != null)
			{
				foreach (Mull m in smg.Mulls)
				{
					if (m.MullType != MullTypes.Perpendicular || m.SelectedMullOption == null || m.SelectedMullOption.BackendName != "Flush Mull") continue;
					if (m.Width <= 72 && smallestFlushMull == null) smallestFlushMull = m;
					else if (m.Width > 72 && largestFlushMull == null) largestFlushMull = m;
				}
			}
			Mull first = smallestFlushMull ?? largestFlushMull;
			return first != null && first.VisualIndicator == oMull.VisualIndicator;
		}
	}
}
