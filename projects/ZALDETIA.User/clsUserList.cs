/*
 * A plain list of users, with no members beyond those of List<clsUser>.
 */
using System.Collections.Generic;

namespace ZALDETIA.User
{
    public class clsUserList : List<clsUser>
    {
    }
}
