using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;
using ZALDETIA.Controls.LineItemControl.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using WeltaRia.CustomCode.Shared;
using WeltaRia.ProgrammingPoints;
using WeltaRia.ProgrammingPoints.LineItemControlSettings;
using System;

namespace TorraTo.LineItemContainerBottomModule
{
    /// <summary>
    /// Owns the view and passes it the quote, application object and programming points taken from
    /// the region's init arguments.
    /// </summary>
    class LineItemContainerBottomModule : IModule, IDisposable
    {
        #region IModule Implementation
        public void Initialize(IModuleInitializationInfo moduleInitializationInfo)
        {
            // The view reads Module, the aggregators and CurrentQuote only from its Loaded handler
            // onward. Assigning them after creating it works as long as Initialize finishes before
            // the view loads.
            View = new LineItemContainerBottomControl() { Module = this };  // Create the view for this Module instance
            RegionEventAggregator = moduleInitializationInfo.RegionEventAggregator;  // Region specific EventAggregator
            GlobalEventAggregator = moduleInitializationInfo.GlobalEventAggregator;  // Global EventAggregator
            // The init arguments must be LIMCCustomRegionInitParameters, or the cast throws
            // InvalidCastException. A wrong AppObject type gives null instead.
            AppObject = (((LIMCCustomRegionInitParameters)moduleInitializationInfo.ModuleInitializationArgs).AppObject as clsApplicationObject);  // Parmadigm clsApplictionObject
            ProgrammingPoints = (((LIMCCustomRegionInitParameters)moduleInitializationInfo.ModuleInitializationArgs).ProgrammingPoints);  // Paradigm Programming Points
            // The quote is captured once here, and the view reads it on every refresh event.
            CurrentQuote = (((LIMCCustomRegionInitParameters)moduleInitializationInfo.ModuleInitializationArgs).Quote);  // Current Paradigm Quote at the time of initialization
            Context = (((LIMCCustomRegionInitParameters)moduleInitializationInfo.ModuleInitializationArgs).Context);  // Current line item control context
        }
        #endregion

        #region Properties
        /// <summary>
        /// Returns Paradigm clsApplicationObject
        /// </summary>
        public clsApplicationObject AppObject { get; private set; }
        /// <summary>
        /// Returns Paradigm ProgrammingPoints
        /// </summary>
        public AProgrammingPoints ProgrammingPoints { get; private set; }
        /// <summary>
        /// Returns Line Item Control Context
        /// </summary>
        public LineItemControlContexts Context { get; private set; }
        /// <summary>
        /// Returns Paradigm clsQuotation
        /// </summary>
        public clsQuotation CurrentQuote { get; private set; }
        /// <summary>
        /// Returns the Module's View
        /// </summary>
        public IView View { get; set; }
        /// <summary>
        /// Returns Region EventAggregator
        /// </summary>
        public IEventAggregator RegionEventAggregator { get; set; }
        /// <summary>
        /// Returns Global EventAggregator
        /// </summary>
        public IEventAggregator GlobalEventAggregator { get; set; }
        #endregion

        #region IDiposable Implementation
        // Required as part of IDisposable interface
        public void Dispose()
        { }
        #endregion

        // Declare private variables for RestoreField4Value
        private AlvevioExtraField4Data m_oOriginalField4BeforeSet;

        /// <summary>
        /// Highjack Field 4 so we can put in some alternate magic without the user ever knowing.
        /// </summary>
        /// <param name="value">Value to place in Field 4</param>
        /// <param name="propagateValueToChildQuotes">Whether the value is carried to child quotes</param>
        public void SetField4Value(string value, bool propagateValueToChildQuotes)
        {
            // Get the extra field before we changed it 
            //  so we can restore it for any possible SavedQuoteData.
            string sOriginalField4 = CurrentQuote.ExtraFields[3].ToString();
            // Index 3 is the fourth extra field. A separate copy is parsed so the saved original
            // is untouched by the edits below.
            if (m_oOriginalField4BeforeSet == null)
              m_oOriginalField4BeforeSet = new AlvevioExtraField4Data(sOriginalField4);

            // Now let's update the field and set it.
            AlvevioExtraField4Data oField4 = new AlvevioExtraField4Data(sOriginalField4);
            oField4.Value = value;
            oField4.PropagateValueToChildQuotes = propagateValueToChildQuotes;
            // Writes only when the serialized text differs, so an unchanged value leaves the quote
            // untouched.
            if (CurrentQuote.ExtraFields[3].ToString() != oField4.ToString())
              CurrentQuote.ExtraFields[3] = oField4.ToString();
        }
        /// <summary>
        /// Restore Field 4 to what it originally was set to.
        /// </summary>
        public void RestoreField4Value()
        {
            // A null saved original means no set is pending, so a call without a prior set does
            // nothing. The saved copy is dropped even when the field already equals the original.
            if ((m_oOriginalField4BeforeSet != null) && (CurrentQuote.ExtraFields[3].ToString() != m_oOriginalField4BeforeSet.ToString()))
            {
              // The quote is marked dirty so the caption bar shows the restored field as unsaved.
              CurrentQuote.ExtraFields[3] = m_oOriginalField4BeforeSet.ToString();
              // Propogate the changes so that the caption bar will show it is dirty -- the field has been set after the last save action.
              CurrentQuote.OnSetQuoteDirty(false, CurrentQuote);
            }
            m_oOriginalField4BeforeSet = null;
        }

        /// <summary>
        /// Creates Alternate in this alternate series.
        /// </summary>
        /// <param name="suggestion">Suggestion to create the alternate from</param>
        public bool CreateAlternateSeries(SuggestionWhole suggestion)
        {
            return SuggestionsSharedLibrary.RaiseCreateAlternateSeries(CurrentQuote, AppObject, suggestion, GlobalEventAggregator);
        }

        /// <summary>
        /// Creates Alternate with the suggested answer changes.
        /// </summary>
        /// <param name="suggestion">Suggestion to create the alternate from</param>
        public bool CreateAlternateAnswer(SuggestionWhole suggestion)
        {
            // Raised on the global aggregator through the shared library. The returned flag
            // decides whether the view shows its failure message.
            return SuggestionsSharedLibrary.RaiseCreateAlternateAnswer(CurrentQuote, AppObject, suggestion , GlobalEventAggregator);
        }
    }
}
