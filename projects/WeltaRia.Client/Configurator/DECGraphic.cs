namespace WeltaRia.DECGraphic
{
    /// <summary>A graphic configuration dialog whose state WindowAndDoorConfigurator reads back (UpdateState).</summary>
    public partial interface IConfigurationDEC
    {
    }

    /// <summary>What WindowAndDoorConfigurator hands the combined product selection and DEC dialogs.</summary>
    public partial class CombinedProductSelectionAndDECConfiguration : WeltaRia.BusinessLogic.ConfigurationSessionParameters
    {
    }
}
