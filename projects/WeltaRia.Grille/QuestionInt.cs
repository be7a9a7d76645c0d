using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A question with integer answers.</summary>
    public class QuestionInt : Question
    {

        public new int QuestionID { get; set; }
    }
}
