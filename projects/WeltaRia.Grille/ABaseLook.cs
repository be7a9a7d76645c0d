namespace WeltaRia
{
    /// <summary>A base look of a layout answer.</summary>
    public class ABaseLook
    {
    }
}
