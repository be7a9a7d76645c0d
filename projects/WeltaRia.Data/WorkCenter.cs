using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A work center read from the brand database.</summary>
    public class WorkCenter : AWorkCenter
    {
    }
}
