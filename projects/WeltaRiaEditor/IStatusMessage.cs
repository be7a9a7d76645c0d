namespace WeltaRiaEditor
{
    /// <summary>
    /// Where a long data run reports its progress: IEditorDataAccess.ImportItemGroupExtracts takes it,
    /// and the editor's StatusMessage is the one the editor hands in.
    /// </summary>
    public interface IStatusMessage
    {
    }
}
