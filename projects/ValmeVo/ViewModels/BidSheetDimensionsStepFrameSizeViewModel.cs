/*
 * Frame-size dimension option: it asks the configurator for each selected windowset's frame width
 * and height limits and narrows them to the range every windowset accepts. The result is stored
 * both here and on the bid sheet. It stays cached until the bid sheet's ClearDimensions event
 * nulls it, and the next LoadStep then queries the limits again. The option can advance only when
 * both width and height data are complete.
 */
using ZALDETIA.CallOldParadigm;
using TormeVex.Quotation;
using ZALDETIA.LocalDataAccess;
using ValmeVoTypes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ValmeVo.ViewModels
{
	internal class BidSheetDimensionsStepFrameSizeViewModel : ABidSheetDimensionsStepViewModelBase
	{
		private string m_name;

		private float m_minWidth;
		private float m_minHeight;
		private float m_maxWidth;
		private float m_maxHeight;

		#region Properties

		public override string DisplayName
		{
			get
			{
				return m_name;
			}
		}

		public FrameSizeData FrameWidthData { get; set; }

		public FrameSizeData FrameHeightData { get; set; }

		#endregion

		#region Constructor(s)

		public BidSheetDimensionsStepFrameSizeViewModel(string name, BidSheet bidSheet)
		{
			m_name = name;
			m_bidSheet = bidSheet;

			m_oAppObject = bidSheet.AppObject;
			m_gClientId = bidSheet.ClientID;
			m_oVersionInfo = bidSheet.VersionInfo;

			m_bidSheet.ClearDimensions += new EventHandler(ClearedDimensions);
		}
		#endregion

		public override bool IsValidToAdvance()
		{
			// Both data objects come from LoadStep, and they are null again after ClearDimensions
			// until LoadStep runs once more.
			IsReady = FrameWidthData.IsComplete() && FrameHeightData.IsComplete();
			return IsReady;
		}

		public override void LoadStep()
		{
			// Rebuilding only when either object is missing means re-entering the step reuses the
			// existing data rather than querying the configurator again.
			if ((FrameWidthData == null) || (FrameHeightData == null))
			{
				GetMinMaxSettings();
			}
		}

		public override bool HasDimensionData
		{
			// Reporting data unconditionally means the parent step's search for the first option
			// with data always finds at least this one.
			get { return true; }
			protected set { }
		}

		private void GetMinMaxSettings()
		{
			CallConfigurator callConfigurator = GetCallConfigurator();
			clsLineItemMaster tmpLineItemMaster = CreateLineItemMaster();

			m_minWidth = float.MinValue;
			m_maxWidth = float.MinValue;
			m_minHeight = float.MinValue;
			m_maxHeight = float.MinValue;

			List<float> listMinWidths = new List<float>();
			List<float> listMaxWidths = new List<float>();
			List<float> listMinHeights = new List<float>();
			List<float> listMaxHeights = new List<float>();

			// The same line item master is reused for each windowset, with only its BrandID
			// changed before each limits query.
			foreach (BidSheetWindowset ws in m_bidSheet.SelectedWindowsets)
			{
				tmpLineItemMaster.BrandID = ws.BrandID;
				IDictionary<string, string> limitsList = callConfigurator.GetLimitationsListForWindowset(ws.WSID, tmpLineItemMaster);

				// A windowset that lacks a key simply adds nothing to that list; float.Parse uses
				// the current culture and throws if the text is not a number.
				if (limitsList.ContainsKey("Min Frame Width"))
				{
					listMinWidths.Add(float.Parse(limitsList["Min Frame Width"].ToString()));
				}
				if (limitsList.ContainsKey("Max Frame Width"))
				{
					listMaxWidths.Add(float.Parse(limitsList["Max Frame Width"].ToString()));
				}
				if (limitsList.ContainsKey("Min Frame Height"))
				{
					listMinHeights.Add(float.Parse(limitsList["Min Frame Height"].ToString()));
				}
				if (limitsList.ContainsKey("Max Frame Height"))
				{
					listMaxHeights.Add(float.Parse(limitsList["Max Frame Height"].ToString()));
				}
			}

			// The largest minimum and the smallest maximum give the common range. For example,
			// minimum widths 20 and 24 with maximum widths 60 and 72 give 24 to 60. An empty list
			// yields 0.
			m_minWidth = listMinWidths.Count > 0 ? listMinWidths.Max() : 0;
			m_maxWidth = listMaxWidths.Count > 0 ? listMaxWidths.Min() : 0;
			m_minHeight = listMinHeights.Count > 0 ? listMinHeights.Max() : 0;
			m_maxHeight = listMaxHeights.Count > 0 ? listMaxHeights.Min() : 0;

			// Any limit that is not positive, including the 0 used when no windowset reported one,
			// becomes -1; the same object is assigned to the bid sheet and to this view model.
			m_bidSheet.FrameWidthInfo = FrameWidthData = new FrameSizeData() { IsWidth = true,
						MinSize = m_minWidth > 0 ? m_minWidth : -1, MaxSize = m_maxWidth > 0 ? m_maxWidth : -1, SizeIncrement = -1 };
			m_bidSheet.FrameHeightInfo = FrameHeightData = new FrameSizeData() { IsWidth = false,
						MinSize = m_minHeight > 0 ? m_minHeight : -1, MaxSize = m_maxHeight > 0 ? m_maxHeight : -1, SizeIncrement = -1 };
		}

		/// <summary>
		/// Nulling both objects is what makes the next LoadStep rebuild the limits.
		/// </summary>
		private void ClearedDimensions(object sender, EventArgs e)
		{
			FrameWidthData = null;
			FrameHeightData = null;
		}
	}
}
