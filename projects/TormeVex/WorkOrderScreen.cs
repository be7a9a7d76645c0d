/*
 * An empty class containing an empty nested CompletedScreen class.
 */
namespace TormeVex
{
    public class WorkOrderScreen
    {
        public class CompletedScreen
        {
        }
    }
}
