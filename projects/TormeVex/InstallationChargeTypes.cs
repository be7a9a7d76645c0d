namespace TormeVex
{
    /// <summary>
    /// This is correspondant to  the type of charge you want to be charged for.
    /// Each charge can have a different price if multiple keys are available.
    /// </summary>
    public enum InstallationChargeTypes
    {
        /// <summary>
        /// Charge will default for adding labour only to selection
        /// </summary>
        Labor = 0,
        /// <summary>
        /// Charge will default for adding material only to selection
        /// </summary>
        Material = 1,
        /// <summary>
        /// Charge will default for adding material and labour to selection
        /// </summary>
        MaterialAndLabor = 2,
    }
}
