/*
 * Declares the calls a progress display receives: setup, teardown, status text, record count and
 * position, database name, and completion with a retry flag.
 */
namespace ZALDETIA.CreateLocalDatabase
{
    public interface IASIProgressCallback3
    {
        void Initialize();
        void SetText(string text);
        void SetRecordCount(int count);
        void SetCurrentRecordNumber(int number);
        void SetWorkCompleted(bool Completed, bool EnableRetry);
        void Terminate();
        void SetDatabaseName(string DatabaseName);
    }
}
