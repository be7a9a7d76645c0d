/*
 * Declares a Calendar class that has no members at all.
 */
namespace TormeVex
{
    public class Calendar
    {
    }
}
