namespace WeltaRia
{
    /// <summary>
    /// Members of IConfigurator/IConfiguratorNoDomain that CallConfigurator (016) calls and that none of 172's
    /// pieces holds. The data access mode 016 hands on is the configurator's remote mode when it is Remote (016's
    /// mode for a user who runs configurators remotely, and its RemoteMode); nothing shows what the other
    /// settings do: they are kept, and the BOM item names of a kind (ConfiguratorBomItemTypes has no kinds yet)
    /// are none.
    /// </summary>
    public partial class WindowAndDoorConfigurator
    {
        public ConfiguratorDataAccessModes DataAccessMode { set { RemoteMode = value == ConfiguratorDataAccessModes.Remote; } }

        public bool AllowAddPartsInXml { private get; set; }

        public string[] GetBomItemNames(ConfiguratorBomItemTypes itemType)
        {
            return new string[0];
        }
    }
}
