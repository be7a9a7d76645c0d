using System;
using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Answers kept apart from their questions.</summary>
    public class DetachedAnswerList : List<DetachedAnswer>
    {
    }
}
