using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A window set's system settings.</summary>
    [System.Serializable]
    public class SystemSettingList : List<SystemSetting>
    {
    }
}
