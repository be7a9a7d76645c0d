using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ReportDataProvider
{
    /// <summary>Writes the XML files the shipping reports read (BaseShippingDataProvider is the standard one).</summary>
    public interface IShippingDataProvider
    {
        void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration ConfigurationObject);
        void GeneratePackingListReportXml(string Path, ref WorkOrderList temporders);
        void GenerateShippingReportXml(string Path, ref WorkOrderList temporders, string DateThrough);
    }
}
