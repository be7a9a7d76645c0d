using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Which scan the work order status form is: completing work orders, or printing their labels (FormScanLabelReportRevised).</summary>
    public enum FormFrom
    {
        adFormCompleteWorkOrder,
        adFormScanLabelReport,
    }

    /// <summary>Whether scanning an assembly complete completes its child assemblies too, from the bottom up as their schedules allow.</summary>
    public enum ScanAssemblyInScheduleRecursionMode
    {
        None,
        BottomUpWithSchedulerCheck,
    }

    /// <summary>What a scanned number names when the scan moves it to a location.</summary>
    public enum LineItemType : byte
    {
        WorkOrder,
        AssemblySequence,
    }

    /// <summary>A named ID (a location, a shift) as the combo boxes list it.</summary>
    public class NameInt
    {
        public int ID { get; set; }
        public string Name { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>A list of named IDs (shifts, branches), as the release and change-start dialogs fill their combo boxes from it.</summary>
    public class NameIntList : List<NameInt>
    {
    }

    /// <summary>The assembly sequences a scan found.</summary>
    public class AssemblySequenceList : List<AssemblySequence>
    {
    }
}
