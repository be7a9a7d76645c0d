using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// The users that UserDataMgt.GetSerialization writes and LoadSerialization reads.
    /// </summary>
    public class UserDataMgtList : List<UserDataMgt>
    {
    }
}
