using System;

namespace ObbeLor.ViewModels
{
    /// <summary>The button of a WPF dialog the user clicked: true positive, false negative, null cancel.</summary>
    public class DialogButtonClickEventArgs : EventArgs
    {
        public bool? Result { get; set; }
    }
}
