/*
 * Declares a reporting contract that runs with three connection strings and takes a write-only
 * user.
 */
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    public interface ICalnovioReporting
    {
        void Run(string BraberenConnectionString, string CalnovioConnectionString, string TrackpointConnectionString);
        clsUser User { set; }
    }
}
