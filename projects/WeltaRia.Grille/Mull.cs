using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    /// <summary>A mull between two units: a question whose answers are the mull's types, values and options.</summary>
    public partial class Mull : Question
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

        /// <summary>The mull's orientation (Orientation).</summary>
        public MullOrientations MullOrientation
        {
            get { return Orientation; }
            set { Orientation = value; }
        }

        public MullOption SelectedMullOption { get; set; }
        public string SelectedMullOptionBackendName { get; set; }

        /// <summary>The questions of the selected mull option, found by backend name.</summary>
        public ExtensibleMullQuestionList QuestionsForSelectedOption { get; set; } = new ExtensibleMullQuestionList();

        public string VisualIndicator { get; set; }

        // The mull's place in the drawing, in inches: EndX and EndY follow from the start and size.
        public float StartX { get; set; }
        public float StartY { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public float EndX
        {
            get { return StartX + Width; }
            set { Width = value - StartX; }
        }

        public float EndY
        {
            get { return StartY + Height; }
            set { Height = value - StartY; }
        }

        // The units and window sets on each side of the mull.
        public WindowList LeftWindows { get; set; } = new WindowList();
        public WindowList RightWindows { get; set; } = new WindowList();
        public WindowList TopWindows { get; set; } = new WindowList();
        public WindowList BottomWindows { get; set; } = new WindowList();
        public WindowsetList LeftWindowSets { get; set; } = new WindowsetList();
        public WindowsetList RightWindowSets { get; set; } = new WindowsetList();
        public WindowsetList TopWindowSets { get; set; } = new WindowsetList();
        public WindowsetList BottomWindowSets { get; set; } = new WindowsetList();

        public bool HasTopAndBottomWindows()
        {
            return TopWindows.Count > 0 && BottomWindows.Count > 0;
        }

        public bool HasLeftAndRightWindows()
        {
            return LeftWindows.Count > 0 && RightWindows.Count > 0;
        }

        /// <summary>The mull's advanced drawing parametric (a PK library object), when it has one.</summary>
        public object ADP { get; set; }

        /// <summary>What the mull draws.</summary>
        public ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC { get; set; } = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();
    }
}
