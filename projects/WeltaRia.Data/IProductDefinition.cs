namespace WeltaRia.Data
{
    /// <summary>A window set or window as an A/B test evaluator sees it.</summary>
    public partial interface IProductDefinition
    {
    }
}
