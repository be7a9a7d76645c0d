/*
 * A class whose only member is an empty public parameterless constructor.
 */
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class ILinealOptimization
    {
        public ILinealOptimization()
        {
        }
    }
}
