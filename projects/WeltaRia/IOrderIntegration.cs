namespace WeltaRia
{
    /// <summary>
    /// An order integration plug-in: exports the quote it was given and reports why it could not.
    /// </summary>
    public interface IOrderIntegration
    {
        bool RunIntegration(object parameters, out string errorMessage);
    }
}
