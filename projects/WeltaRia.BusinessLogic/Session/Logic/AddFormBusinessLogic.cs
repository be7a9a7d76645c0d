namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of adding a product to a window group: product selection, quick codes, stacking and mulling.</summary>
    public class AddFormBusinessLogic
    {
        public AddFormBusinessLogic(MultiBrandDataAccess allDataAccess, ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck)
        {
            AllDataAccess = allDataAccess;
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        public MultiBrandDataAccess AllDataAccess { get; private set; }
        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }
    }
}
