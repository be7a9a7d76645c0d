/*
 * An assessment mismatch question type that declares no members of its own.
 */
namespace TormeVex
{
    public class AssessmentMismatchQuestion
    {
    }
}
