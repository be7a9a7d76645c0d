using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    /// <summary>A mull between two units: a question whose answers are the mull's types, values and options.</summary>
    public class Mull : Question
    {
        public MullTypes MullType { get; set; }

        public List<MullOption> MullOptions { get; set; }

        public Hashtable MullOptionToQuestions { get; set; }

        public ExtensibleMullQuestionList Questions { get; set; }

        public float MaxValue { get; set; }

        public float MinValue { get; set; }

        public bool ConvertUOM { get; set; }

        public AnsweredBy MullTypeAnsweredBy { get; set; }

        public int WSID { get; set; }

        public AnsweredBy MullValueAnsweredBy { get; set; }

        public Guid MullID { get; set; }

        public float Value { get; set; }

        public Mull()
        {
        }

        public Mull(MullOrientations orientation)
        {
            Orientation = orientation;
        }

        public MullOrientations Orientation { get; set; }

        public new MullQuestionTypes QuestionType { get; set; }
    }
}
