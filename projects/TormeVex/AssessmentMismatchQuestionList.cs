using System.Collections.Generic;

namespace TormeVex
{
    public class AssessmentMismatchQuestionList : List<AssessmentMismatchQuestion>
    {
    }
}
