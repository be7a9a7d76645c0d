namespace ObbeLor
{
    /// <summary>Shows a WPF dialog's view model in a window: true for its positive button, false for its negative one, null for cancel.</summary>
    public interface IUIWindowDialogService
    {
        bool? ShowDialog(string title, object datacontext);
    }
}
