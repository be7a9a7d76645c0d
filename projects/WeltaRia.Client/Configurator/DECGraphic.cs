namespace WeltaRia.DECGraphic
{
    /// <summary>A graphic configuration dialog whose state 172 reads back (UpdateState).</summary>
    public partial interface IConfigurationDEC
    {
    }

    /// <summary>What 172 hands the combined product selection and DEC dialogs.</summary>
    public partial class CombinedProductSelectionAndDECConfiguration : WeltaRia.BusinessLogic.ConfigurationSessionParameters
    {
    }
}
