namespace ZALDETIA.IDataAccess
{
    public class LockResult
    {
    }
}
