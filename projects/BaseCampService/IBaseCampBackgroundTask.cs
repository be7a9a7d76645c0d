namespace BaseCampService.BackgroundTask
{
    /// <summary>A background task plug-in that BaseCampBackgroundTaskManager loads and runs on its interval.</summary>
    public interface IBaseCampBackgroundTask
    {
        void Run();
    }
}
