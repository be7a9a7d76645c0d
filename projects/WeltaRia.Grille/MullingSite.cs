namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// A place in a window group where a unit can be mulled; sites are told apart by reference.
    /// </summary>
    public partial class MullingSite
    {
    }
}
