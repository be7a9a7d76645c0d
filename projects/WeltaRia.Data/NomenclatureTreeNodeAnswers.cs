using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The answers of a nomenclature tree node for one question.</summary>
    public class NomenclatureTreeNodeAnswers : List<Guid>
    {
    }
}
