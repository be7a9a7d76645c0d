using System.ComponentModel;

namespace ZALDETIA.Controls
{
    /// <summary>The combo box's list restriction and style, as ZALDETIA.SchedulerNET's container form sets them.</summary>
    public partial class AutoCompleteComboBox
    {
        public enum StyleComboBox { NONE, DropDownList, Normal = 2, Standard = 3 }

        public StyleComboBox Style { get; set; }

        /// <summary>Text typed that is no entry's text is not kept: leaving the box goes back to the selected entry.</summary>
        public bool LimitToList { get; set; }

        protected override void OnValidating(CancelEventArgs e)
        {
            if (LimitToList && FindStringExact(Text) < 0)
                Text = SelectedItem == null ? string.Empty : GetItemText(SelectedItem);
            base.OnValidating(e);
        }
    }
}
