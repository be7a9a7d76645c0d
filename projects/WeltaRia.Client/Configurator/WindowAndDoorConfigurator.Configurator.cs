namespace WeltaRia
{
    /// <summary>
    /// Members of IConfigurator/IConfiguratorNoDomain that CallConfigurator (016) calls and that none of 172's
    /// pieces holds. Nothing in the tree shows what they do: the settings are kept, and the BOM item names of a
    /// kind (ConfiguratorBomItemTypes has no kinds yet) are none.
    /// </summary>
    public partial class WindowAndDoorConfigurator
    {
        public ConfiguratorDataAccessModes DataAccessMode { private get; set; }

        public bool AllowAddPartsInXml { private get; set; }

        public string[] GetBomItemNames(ConfiguratorBomItemTypes itemType)
        {
            return new string[0];
        }
    }
}
