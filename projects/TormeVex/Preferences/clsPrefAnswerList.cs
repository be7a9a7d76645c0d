using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The answers of a preference question.</summary>
    public class clsPrefAnswerList : List<clsPrefAnswer>
    {
    }
}
