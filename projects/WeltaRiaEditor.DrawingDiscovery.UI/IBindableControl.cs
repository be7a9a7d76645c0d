namespace WeltaRiaEditor.DrawingDiscovery.UI
{
    /// <summary>A control that shows and edits the object it is bound to (ABindableControl's contract).</summary>
    public interface IBindableControl<T>
    {
        T DataContext { get; set; }
    }
}
