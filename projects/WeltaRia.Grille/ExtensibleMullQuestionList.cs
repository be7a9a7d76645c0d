using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The questions of an extensible mull.</summary>
    public class ExtensibleMullQuestionList : List<ExtensibleMullQuestion>
    {
    }
}
