namespace WeltaRia.Data
{
    /// <summary>A series family of a brand: its ID, name and the window sets it holds.</summary>
    public class Template
    {
    }
}
