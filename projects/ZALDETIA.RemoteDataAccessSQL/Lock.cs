namespace ZALDETIA.IDataAccess
{
    public class Lock
    {
    }
}
