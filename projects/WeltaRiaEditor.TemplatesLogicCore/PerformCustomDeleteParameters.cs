/*
 * Carries the same data as the deactivate parameters, the editor object, brand, skip flags, quote
 * count and form handle, as one argument.
 */
using System;

namespace WeltaRiaEditor
{
	public class PerformCustomDeleteParameters
	{
		/// <summary>
		/// The editor object and brand can be set only by the constructor.
		/// </summary>
		public EditorAppObject EditorAppObject { get; private set; }
		public AddEditBrandSaveData SelectedBrand { get; private set; }
		public bool SkipSaveBrand { get; set; }
		public bool SkipRefreshUI { get; set; }
		public int QuotesTiedToBrand { get; set; }
		public IntPtr CallingFormHandle { get; set; }

		public PerformCustomDeleteParameters(EditorAppObject editorAppObject, AddEditBrandSaveData selectedBrand, IntPtr handle)
		{
			// A value of -1 marks that no quote count has been assigned yet.
			QuotesTiedToBrand = -1;
			this.EditorAppObject = editorAppObject;
			this.SelectedBrand = selectedBrand;
			CallingFormHandle = handle;
		}
	}
}
