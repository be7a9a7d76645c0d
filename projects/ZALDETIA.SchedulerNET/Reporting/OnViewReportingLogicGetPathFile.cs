using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Asks the screen that prints through ViewReportingLogic for the data file of a report of the given type.</summary>
    public delegate string OnViewReportingLogicGetPathFile(int Type, IActiveReport Report);
}
