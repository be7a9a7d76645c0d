using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>The brand's configurator settings, by name.</summary>
    public class ConfigNameValue
    {
    }
}
