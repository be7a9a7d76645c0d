/*
 * Dimensions step of the bid sheet, holding the call size, frame size and block size options and
 * tracking which one is current. Selection flows both ways. Setting CurrentDimensionOption flags
 * the option and records its kind on the bid sheet. An option that becomes selected on its own
 * reports it through PropertyChanged, and ChangedDimensionOption then makes it current. LoadStep
 * loads every option and then picks a current one. Advancing defers to the current option, and
 * finishing compares the bid sheet's combination count with its allowed maximum.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using ValmeVoTypes;

namespace ValmeVo.ViewModels
{
	public class BidSheetDimensionsStepViewModel : ABidSheetStepViewModelBase
	{
		private ABidSheetDimensionsStepViewModelBase m_currentDimensionOption;

		#region Properties

		public override string DisplayName
		{
			get
			{
				return "Dimensions";
			}
		}

		public List<ABidSheetDimensionsStepViewModelBase> DimensionOptions { get; set; }

		public ABidSheetDimensionsStepViewModelBase CurrentDimensionOption
		{
			get
			{
				return m_currentDimensionOption;
			}
			set
			{
				if (value != m_currentDimensionOption)
				{
					if (m_currentDimensionOption != null)
						m_currentDimensionOption.IsSelectedOption = false;

					// The field is assigned before IsSelectedOption is set to true. The notice
					// that follows re-enters this setter through ChangedDimensionOption, finds the
					// value already current, and stops there.
					m_currentDimensionOption = value;

					if (m_currentDimensionOption != null)
					{
						m_currentDimensionOption.IsSelectedOption = true;

						// An option of any other type, or a null value, leaves the bid sheet's
						// SelectedDimensionOption as it was.
						if (m_currentDimensionOption is BidSheetDimensionsStepCallSizeViewModel)
						{
							m_bidSheet.SelectedDimensionOption = DimensionOptionTypes.Call_Size;
						}
						else if (m_currentDimensionOption is BidSheetDimensionsStepFrameSizeViewModel)
						{
							m_bidSheet.SelectedDimensionOption = DimensionOptionTypes.Frame_Size;
						}
						else if (m_currentDimensionOption is BidSheetDimensionsStepBlockSizeViewModel)
						{
							m_bidSheet.SelectedDimensionOption = DimensionOptionTypes.Block_Size;
						}
					}

					OnPropertyChanged("CurrentDimensionOption");
				}
			}
		}
		#endregion

		#region Constructor(s)

		public BidSheetDimensionsStepViewModel(BidSheet bidSheet)
			: base()
		{
			m_bidSheet = bidSheet;

			m_oAppObject = bidSheet.AppObject;
			m_gClientId = bidSheet.ClientID;
			m_oVersionInfo = bidSheet.VersionInfo;

			DimensionOptions = new List<ABidSheetDimensionsStepViewModelBase>();

			// Add the possible options
			BidSheetDimensionsStepCallSizeViewModel vmCallSize = new BidSheetDimensionsStepCallSizeViewModel("Call Size", m_bidSheet);
			// Each option is subscribed so that toggling it on in the view makes it the current
			// option.
			vmCallSize.PropertyChanged += new PropertyChangedEventHandler(ChangedDimensionOption);
			DimensionOptions.Add(vmCallSize);

			BidSheetDimensionsStepFrameSizeViewModel vmFrameSize = new BidSheetDimensionsStepFrameSizeViewModel("Frame Size", m_bidSheet);
			vmFrameSize.PropertyChanged += new PropertyChangedEventHandler(ChangedDimensionOption);
			DimensionOptions.Add(vmFrameSize);

			BidSheetDimensionsStepBlockSizeViewModel vmBlockSize = new BidSheetDimensionsStepBlockSizeViewModel("Block Size", m_bidSheet);
			vmBlockSize.PropertyChanged += new PropertyChangedEventHandler(ChangedDimensionOption);
			DimensionOptions.Add(vmBlockSize);

			CurrentDimensionOption = null;

			JumpToStepCommand = new RelayCommand(new Action(JumpToStep), new Func<bool>(CanJumpToStep));

			m_bidSheet.ClearDimensions += new EventHandler(ClearedDimensions);
		}
		#endregion

		#region Methods

		public override bool IsValidToAdvance()
		{
			// With no current option the step is never ready.
			IsReady = !(CurrentDimensionOption == null) && CurrentDimensionOption.IsValidToAdvance();

			return IsReady;
		}

		public override void LoadStep()
		{
			foreach (var dimensionItem in DimensionOptions)
			{
				dimensionItem.LoadStep();
			}

			// select proper radio button, ALWAYS on entry, to ensure any needed visual(s) are displayed
			if ((CurrentDimensionOption == null) || !CurrentDimensionOption.HasDimensionData)
			{
				// Options are tried in the order they were added: call size, then frame size, then
				// block size. Frame size always reports data, so First finds a match in the list
				// the constructor builds.
				CurrentDimensionOption = DimensionOptions.First(dopt => dopt.HasDimensionData);
			}
		}

		public override bool FinishStep()
		{
			// A count equal to the maximum still passes.
			bool areAllValuesValid = m_bidSheet.GetNumCombos() <= m_bidSheet.MaximumConfigurationsAllowed;
			return areAllValuesValid;
		}
		#endregion

		private void ChangedDimensionOption(object sender, PropertyChangedEventArgs e)
		{
			// Other property notices from the options are ignored, and since deselection raises
			// nothing, only newly selected options reach this point.
			if (e.PropertyName == "IsSelectedOption")
			{
				ABidSheetDimensionsStepViewModelBase vm = sender as ABidSheetDimensionsStepViewModelBase;
				if (vm != null)
				{
					CurrentDimensionOption = vm;
				}
			}
		}

		/// <summary>
		/// The current option is kept, and the option view models reset their own data on this
		/// event.
		/// </summary>
		private void ClearedDimensions(object sender, EventArgs e)
		{
			// Only the step status needs to be updated here
			OnStatusChanged(false);
		}
	}
}
