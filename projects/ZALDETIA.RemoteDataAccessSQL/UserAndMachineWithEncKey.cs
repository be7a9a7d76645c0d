namespace ZALDETIA.RemoteDataAccessSQL
{
    public class UserAndMachineWithEncKey
    {
    }
}
