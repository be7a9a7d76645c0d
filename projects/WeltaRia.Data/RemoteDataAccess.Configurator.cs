/*
 * Exposes ParadigmPlusAppConfig under a second, read-only property name.
 */
namespace WeltaRia.Data
{
    public partial class RemoteDataAccess
    {
        public ParadigmPlusAppConfig SeldaVexAppConfig
        {
            get { return ParadigmPlusAppConfig; }
        }
    }
}
