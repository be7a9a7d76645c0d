namespace WeltaRiaEditor
{
    /// <summary>
    /// WorkStation type
    /// </summary>
    public enum WorkStationType
    {
        /// <summary>
        /// Window is 0, so an unset value defaults to Window.
        /// </summary>
        Window = 0,
        MullGroup = 1
    }
}
