using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>Question and answer pairs.</summary>
    public class QAPairList : System.Collections.Generic.List<QAPair>
    {
    }
}
