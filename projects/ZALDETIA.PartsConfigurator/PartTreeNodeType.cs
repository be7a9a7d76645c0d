namespace ZALDETIA.PartsConfigurator
{
    /// <summary>What a node of the parts browser tree stands for.</summary>
    public enum PartTreeNodeType
    {
        Root,
        Category,
        Part,
        Custom,
        Spacer,
    }
}
