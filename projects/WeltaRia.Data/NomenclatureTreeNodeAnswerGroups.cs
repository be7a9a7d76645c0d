using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The answers of a nomenclature tree node, by group.</summary>
    public class NomenclatureTreeNodeAnswerGroups : List<NomenclatureTreeNodeAnswers>
    {
    }
}
