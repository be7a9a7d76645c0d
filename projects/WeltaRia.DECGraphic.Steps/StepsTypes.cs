using System;
using System.Collections.Generic;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;

namespace WeltaRia.DECGraphic.Steps
{
    /// <summary>How a step shows a multiple choice question.</summary>
    public enum StepsQuestionDisplayType
    {
        MultiChoice,
        MultiChoiceSmallIcons,
    }

    /// <summary>The size the step controls lay their answer tiles out in.</summary>
    public class ComputedSizeInformation
    {
        public double Width { get; set; }
        public double Height { get; set; }
    }

    /// <summary>One differs breakout's answer controls, and whether their images are still to be loaded.</summary>
    public class BreakoutAnswersInfo
    {
        public BreakoutAnswersInfo(bool loadImages, List<BaseAnswerControlWPF> newAnswers)
        {
            LoadImages = loadImages;
            NewAnswers = newAnswers;
        }

        public bool LoadImages { get; private set; }
        public List<BaseAnswerControlWPF> NewAnswers { get; private set; }
    }

    public delegate void DiffersBreakoutSelectedEventHandler(object sender, DiffersBreakoutSelectedEventArgs e);
    public delegate bool SelectAnswerEventHandler(object sender, SelectAnswerEventArgs e);
    public delegate void PreviewAnswerDrawingEventHandler(object sender, PreviewAnswerDrawingEventArgs e);
    public delegate void QuoteClonedEventHandler(object sender, QuoteClonedEventArgs e);
    public delegate void AnswerListLostFocusEventHandler(object sender, EventArgs e);
    public delegate void DiffersClickedEventHandler(object sender, EventArgs e);
    public delegate void UpdateDrawingClickedEventHandler(object sender, EventArgs e);

    /// <summary>The unit (breakout) chosen in a differs question, and whether it was chosen by the first load.</summary>
    public class DiffersBreakoutSelectedEventArgs : EventArgs
    {
        public DiffersBreakoutSelectedEventArgs(int breakoutIndex, bool fromInitialLoad)
        {
            BreakoutIndex = breakoutIndex;
            FromInitialLoad = fromInitialLoad;
        }

        public int BreakoutIndex { get; private set; }
        public bool FromInitialLoad { get; private set; }
    }

    /// <summary>An answer chosen for a question: an answer of the list, or a typed value.</summary>
    public class SelectAnswerEventArgs : EventArgs
    {
        public SelectAnswerEventArgs(QuestionInformation question, AnswerTag answer, string answerText)
        {
            Question = question;
            Answer = answer;
            AnswerText = answerText;
        }

        public QuestionInformation Question { get; private set; }
        public AnswerTag Answer { get; private set; }
        public string AnswerText { get; private set; }
    }

    /// <summary>An answer the user points at, whose drawing is to be previewed.</summary>
    public class PreviewAnswerDrawingEventArgs : EventArgs
    {
        public PreviewAnswerDrawingEventArgs(QuestionInformation question, AnswerTag answer)
        {
            Question = question;
            Answer = answer;
        }

        public QuestionInformation Question { get; private set; }
        public AnswerTag Answer { get; private set; }
    }

    /// <summary>The copy of the quote an answer control priced its answer on.</summary>
    public class QuoteClonedEventArgs : EventArgs
    {
        public QuoteClonedEventArgs(clsQuotation clonedQuote)
        {
            ClonedQuote = clonedQuote;
        }

        public clsQuotation ClonedQuote { get; private set; }
    }
}
