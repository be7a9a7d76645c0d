using System.Collections.Generic;

namespace TormeVex
{
    public class UserToTwoStepCompanyList : List<UserToTwoStepCompany>
    {
    }
}
