namespace WeltaRia
{
    /// <summary>
    /// Members of IConfigurator/IConfiguratorNoDomain that CallConfigurator (ZALDETIA.CallOldParadigm) calls and that none of WeltaRia.Client's
    /// pieces holds. The data access mode ZALDETIA.CallOldParadigm hands on is the configurator's remote mode when it is Remote (ZALDETIA.CallOldParadigm's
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
