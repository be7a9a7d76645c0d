/*
 * Shared contract for connectivity tests: enums for DLL category and native-image status, and an
 * interface whose Run fills the result properties and raises UpdateStatus with a flag telling
 * whether a test is running.
 */
namespace ZALDETIA.FENMEROConnectivityTests
{
    public enum DLLCategory
    {
        Unknown = 0,
        BrabeRen,
        Configurator,
        PK
    }

    public enum NativeImageStatus
    {
        Unchecked = 0,
        NotLoaded,
        Passed,
        Failed,
        MultipleCopies,
        PartiallyPassed,
    }

    public interface IConnectivityTest
    {
        string Title { get; }
        string ResultMessage { get; }
        string TestPerformed { get; }
        int ErrorCode { get; }
        bool Success { get; }
        void Run();
        event OnUpdateStatus UpdateStatus;
    }

    public delegate void OnUpdateStatus(bool isTestRunning);
}
