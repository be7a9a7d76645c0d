using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>The answers of a nomenclature tree node, by group.</summary>
    public class NomenclatureTreeNodeAnswerGroups : List<NomenclatureTreeNodeAnswers>
    {
    }
}
