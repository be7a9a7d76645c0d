namespace WeltaRia.Data
{
    /// <summary>A node of the stained-glass entries.</summary>
    public class SGDataNode
    {
    }
}
