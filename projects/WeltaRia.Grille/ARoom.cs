using System.IO;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A room of a quote and its questions.</summary>
    public class ARoom : AVSAObject
    {

        public QuestionList RoomQuestions { get; } = new QuestionList();
    }
}
