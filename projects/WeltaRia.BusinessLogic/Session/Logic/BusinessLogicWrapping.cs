namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The wrapping questions' business logic of a configurator: the session hands it on to the
    /// Q&amp;A logic that applies a wrapping answer.
    /// </summary>
    public partial class BusinessLogicWrapping
    {
        public BusinessLogicWrapping(ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck = false)
        {
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }
    }
}
