using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Answers kept apart from their questions.</summary>
    [System.Serializable]
    public class DetachedAnswerList : List<DetachedAnswer>
    {
    }
}
