using ZALDETIA.ApplicationObject;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of a configuration's product tree and product selection questions.</summary>
    public class ItemBusinessLogic
    {
        public ItemBusinessLogic(MultiBrandDataAccess allDataAccess, ParadigmPlusAppConfig appConfig, clsApplicationObject applicationObject)
        {
            AllDataAccess = allDataAccess;
            AppConfig = appConfig;
            ApplicationObject = applicationObject;
        }

        public MultiBrandDataAccess AllDataAccess { get; private set; }
        public ParadigmPlusAppConfig AppConfig { get; private set; }
        public clsApplicationObject ApplicationObject { get; private set; }
    }
}
