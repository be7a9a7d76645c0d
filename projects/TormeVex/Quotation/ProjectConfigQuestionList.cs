/*
 * A plain List of ProjectConfigQuestion with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class ProjectConfigQuestionList : List<ProjectConfigQuestion>
    {
    }
}
