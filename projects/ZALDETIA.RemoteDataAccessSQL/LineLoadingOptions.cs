namespace ZALDETIA.IDataAccess
{
    public class LineLoadingOptions
    {
    }
}
