using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ZALDETIA.CommonUI.Common
{
    /// <summary>A WPF text box whose whole text is selected when it is clicked into or tabbed into, so typing replaces it.</summary>
    public class ClickSelectableTextBoxWPF : TextBox
    {
        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);
            SelectAll();
        }

        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            // The first click only focuses the box, so the selection made on focus stays.
            if (!IsKeyboardFocusWithin)
            {
                e.Handled = true;
                Focus();
            }
            base.OnPreviewMouseLeftButtonDown(e);
        }
    }
}
