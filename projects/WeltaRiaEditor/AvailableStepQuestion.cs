/*
 * Describes a selectable step question with an ID, a type, two names and a display order, and
 * gives it a text form and an ordering. Questions sort first by the integer value of their type,
 * then by ID ignoring case. SameQuestion builds its equality on that ordering, so the names and
 * DisplayOrder play no part in whether two questions are the same.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace WeltaRiaEditor
{
    public class AvailableStepQuestion : IComparable
    {
        public AvailableStepQuestion(string questionID, AvailableStepQuestionTypes questionType, string displayName, string backendName, int displayOrder)
        {
            QuestionID = questionID;
            QuestionType = questionType;
            DisplayName = displayName;
            BackendName = backendName;
            DisplayOrder = displayOrder;
        }

        public string QuestionID { get; set; }
        public AvailableStepQuestionTypes QuestionType { get; set; }
        public string DisplayName { get; set; }
        public string BackendName { get; set; }
        public int DisplayOrder { get; set; }

        public override string ToString()
        {
            // Shows the backend name in brackets only when it adds something: display "Oak" with
            // backend "OAK_01" gives "Oak (OAK_01)", while an empty backend name or one equal to
            // the display name gives just "Oak".
            if (string.IsNullOrEmpty(BackendName) || BackendName == DisplayName)
            {
                return DisplayName;
            }
            return string.Format("{0} ({1})", DisplayName, BackendName);
        }

        public int CompareTo(object obj)
        {
            AvailableStepQuestion q = obj as AvailableStepQuestion;
            if (q != null)
            {
                if (QuestionType == q.QuestionType)
                {
                    return string.Compare(QuestionID, q.QuestionID, StringComparison.InvariantCultureIgnoreCase);
                }
                else
                {
                    return ((int)QuestionType).CompareTo((int)q.QuestionType);
                }
            }
            // Anything that is not an AvailableStepQuestion, null included, is treated as smaller
            // than this instance.
            return 1;
        }

        public static bool SameQuestion(AvailableStepQuestion a, AvailableStepQuestion b)
        {
            if (a == null)
            {
                return (b == null);
            }
            if (b == null)
            {
                return false;
            }
            return a.CompareTo(b) == 0;
        }
    }
}
