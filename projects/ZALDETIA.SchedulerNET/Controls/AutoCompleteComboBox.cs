using System.Windows.Forms;

namespace ZALDETIA.Controls
{
    /// <summary>
    /// A combo box that completes what the user types from its own list (no given file holds it; TrackPointMaintenance's
    /// grid drop-down column edits through it).
    /// </summary>
    public partial class AutoCompleteComboBox : ComboBox
    {
        public AutoCompleteComboBox()
        {
            AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            AutoCompleteSource = AutoCompleteSource.ListItems;
        }
    }
}
