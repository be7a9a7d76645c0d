namespace TormeVex
{
    /// <summary>Opens the configurator on a line item master; returns whether it was launched.</summary>
    public delegate bool LaunchConfigurator(string LineItemMasterID);
}
