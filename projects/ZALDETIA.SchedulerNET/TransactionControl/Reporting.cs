/*
 * Builds a ViewReportingLogic over the given data access and its scheduler configuration,
 * registers the data file path once in the constructor, then hands printing a list of reports, or
 * viewing one report, to that logic's calls that read the registered path and create no data.
 */
using System.Collections;
using TormeVex;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;

namespace ZALDETIA.TransactionControl
{
    /// <summary>Prints or views the chosen reports over a data file the screen wrote (the journal's rows).</summary>
    public class Reporting
    {
        private readonly ViewReportingLogic m_oLogic;

        public Reporting(BaseDataAccess DataAccess, string DataSourcePath, clsUser User)
        {
            m_oLogic = new ViewReportingLogic(DataAccess, DataAccess.SchedulerConfiguration);
            m_oLogic.AddDataSourcePath(DataSourcePath);
        }

        public void PrintReports(ArrayList Reports)
        {
            m_oLogic.PrintReportsWithoutCreatingDataWithDataSourcePath(Reports);
        }

        public void ViewReport(IActiveReport Report)
        {
            m_oLogic.ViewReportWithoutCreatingDataWithDataSourcePath(Report);
        }
    }
}
