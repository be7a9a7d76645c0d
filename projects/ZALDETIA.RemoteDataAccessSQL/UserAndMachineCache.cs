namespace ZALDETIA.RemoteDataAccessSQL
{
    public class UserAndMachineCache
    {
    }
}
