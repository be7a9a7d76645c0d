namespace ZALDETIA.IDataAccess
{
    public class QuoteLimitedInfo
    {
    }
}
