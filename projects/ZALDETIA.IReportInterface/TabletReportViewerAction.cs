namespace ZALDETIA.IReportInterface
{
    /// <summary>What the caller does with the report's PDF once the viewer, opened in tablet mode, closes.</summary>
    public enum TabletReportViewerAction
    {
        None,
        Email,
        Sign
    }
}
