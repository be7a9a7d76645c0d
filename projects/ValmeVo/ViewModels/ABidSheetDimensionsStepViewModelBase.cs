/*
 * Base for the dimension options in the Dimensions step, tracking whether an option is selected
 * and announcing only the change to selected.
 */
namespace ValmeVo.ViewModels
{
	public abstract class ABidSheetDimensionsStepViewModelBase : ABidSheetStepViewModelBase
	{
		private bool m_isSelectedOption;

		#region Properties

		public abstract bool HasDimensionData { get; protected set; }

		public bool IsSelectedOption
		{
			get
			{
				return m_isSelectedOption;
			}
			set
			{
				if (value != m_isSelectedOption)
				{
					m_isSelectedOption = value;
					// Deselection raises no notice, so listeners hear only about the option that
					// has just become selected.
					if (m_isSelectedOption)
					{
						OnPropertyChanged("IsSelectedOption");
					}
				}
			}
		}
		#endregion
	}
}
