/*
 * A list of configurator version records with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ConfiguratorStructList : List<ConfiguratorStruct>
    {
    }
}
