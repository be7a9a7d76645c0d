namespace TormeVex
{
    /// <summary>The client, its discounts and promotions that a configurator is given.</summary>
    public partial class ClientInformationPassedToConfigurator
    {
    }
}
