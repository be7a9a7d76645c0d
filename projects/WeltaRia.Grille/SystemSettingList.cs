using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A window set's system settings.</summary>
    public class SystemSettingList : List<SystemSetting>
    {
    }
}
