namespace TormeVex.ProductGroups
{
    /// <summary>An object filtered by product groups, told which group decided it.</summary>
    public interface ProductGroupInterface
    {
        clsProductGroup ActiveProductGroup { get; set; }
    }
}
