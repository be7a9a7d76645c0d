namespace WeltaRia.DECGraphic.DecGraphicResources
{
    /// <summary>The graphic DEC's texts: the configurator's and the DEC graphic steps' (WeltaRia.DECGraphic.Steps) display texts (DecGraphicResources.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager ResourceManager =
            new System.Resources.ResourceManager("WeltaRia.DECGraphic.DecGraphicResources.Strings", typeof(Strings).Assembly);

        /// <summary>The word put before a special order line's description ("Special " + description, as ZALDETIA.PartsConfigurator's sync and the session's resource give it).</summary>
        public const string SpecialDescription = "Special";

        public static string CustomAlignmentQuestion { get { return ResourceManager.GetString("CustomAlignmentQuestion"); } }

        public static string DisabledMullButtonMessage { get { return ResourceManager.GetString("DisabledMullButtonMessage"); } }

        public static string NoAdditionalUnitsCanBeMulled { get { return ResourceManager.GetString("NoAdditionalUnitsCanBeMulled"); } }

        public static string NoAdditionalUnitsCanBeMulledAtThisLocation { get { return ResourceManager.GetString("NoAdditionalUnitsCanBeMulledAtThisLocation"); } }

        public static string ThreadedDialogCopyingUnitCaption { get { return ResourceManager.GetString("ThreadedDialogCopyingUnitCaption"); } }

        public static string ThreadedDialogCopyingUnitText { get { return ResourceManager.GetString("ThreadedDialogCopyingUnitText"); } }
    }
}
