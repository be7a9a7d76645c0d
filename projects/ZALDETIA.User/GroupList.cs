using System.Collections.Generic;

namespace ZALDETIA.User
{
    /// <summary>The groups a user belongs to.</summary>
    public class GroupList : List<Group>
    {
    }
}
