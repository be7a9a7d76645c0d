using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Views;

namespace ZALDETIA.BraberenQuoteControls.CustomUI
{
    /// <summary>
    /// What the quote's master control hands its toolstrip region (TorraTo's quote toolstrip); the
    /// module hands its toolstrip back in CustomToolstrip.
    /// </summary>
    public class CustomToolStripParameters
    {
        public clsApplicationObject AppObject { get; set; }
        public ToolStrip CustomToolstrip { get; set; }
    }

    public interface IMasterControlQuoteToolstripView : IView
    {
    }

    /// <summary>The quote and the lines selected in it, which a toolstrip button acts on.</summary>
    public class CustomToolstripEventParameters
    {
        public clsQuotation Quote { get; set; }
        public List<clsLineItemMaster> SelectedLIMs { get; set; }
    }

    public class CustomToolstripEvent : CustomUIEvent<CustomToolstripEventParameters> { }

    /// <summary>The host turns the toolstrip's buttons off.</summary>
    public class DisableCustomToolstripEvent : CustomUIEvent<object> { }

    /// <summary>The selection changed; the toolstrip enables its buttons for it.</summary>
    public class UpdateCustomToolstripButtonsEventParameters
    {
        public clsQuotation Quote { get; set; }
        public List<clsLineItemMaster> SelectedLIMs { get; set; }
        public clsApplicationObject AppObject { get; set; }
    }

    public class UpdateCustomToolstripButtonsEvent : CustomUIEvent<UpdateCustomToolstripButtonsEventParameters> { }
}
