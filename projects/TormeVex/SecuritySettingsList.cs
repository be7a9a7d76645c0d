/*
 * A list of security settings, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class SecuritySettingsList : List<SecuritySettings>
    {
    }
}
