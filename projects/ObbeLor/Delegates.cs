using System;

namespace ObbeLor.ViewModels
{
    public delegate void ClientChangedEventHandler(object sender, ClientChangedEventArgs e);
    public delegate void ClientDiscountChangedEventHandler(object sender, ClientDiscountChangedEventArgs e);
    public delegate void DiscountSavedEventHandler(object sender, DiscountSavedEventArgs e);
    public delegate void OnCloseEventHandler(object sender, EventArgs e);
}

namespace ObbeLor.Views
{
    /// <summary>Raised by the discount list when the user starts a new discount.</summary>
    public delegate void NewDiscount();
}
