/*
 * Code-behind for a WPF view. Any list item that gets keyboard focus is selected, so moving into a
 * row from the keyboard selects it.
 */
using System.Windows.Input;

namespace WeltaRiaEditor.DoorModels
{
    /// <summary>
    /// Interaction logic for PresetRangesView.xaml
    /// </summary>
    public partial class PresetRangesView
    {
        public PresetRangesView()
        {
            InitializeComponent();
        }

        private void ListViewItem_PreviewGotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            if (sender is System.Windows.Controls.ListViewItem lvItem)
            {
                lvItem.IsSelected = true;
            }
        }
    }
}
