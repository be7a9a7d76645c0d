using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A window set or window as an A/B test evaluator sees it.</summary>
    public interface IProductDefinition
    {
    }
}
