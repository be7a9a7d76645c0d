/*
 * The kind of a project question; AutoSaveText, the only member, is 0.
 */
namespace TormeVex.Quotation
{
    public enum ProjectQuestionType
    {
        AutoSaveText,

    }
}
