using ZALDETIA.SchedulerNET;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Exposes the file name and a data-exists check alongside file creation.
    /// </summary>
    public interface IPuchaseOrderIntegrationFile
    {
        void Initialize(BaseDataAccess dataAccess, string PONumber, string sDirectory);
        /// <summary>
        /// Set this value to true if integration file is created or data exists.
        /// If this value is false, then assume file creation failed or data does not exist.
        /// </summary>
        bool DataExists();
        string FileName();
        /// <summary>
        /// The name is passed in explicitly, so it need not match FileName().
        /// </summary>
        void CreateFile(string FileName);
    }
}
