namespace TormeVex
{
    public class UserToTwoStepCompany
    {
    }
}
