/*
 * Declares an empty class, which OutputErrorList holds.
 */
namespace TormeVex
{
    public class OutputError
    {
    }
}
