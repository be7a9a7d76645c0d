namespace WeltaRia
{
    /// <summary>How reconstructing a configuration for PK testing failed.</summary>
    public enum PKTestingReconstructErrorType
    {
        GeneralError,
        Threw
    }

    /// <summary>One failure of reconstructing a configuration for PK testing, with its message.</summary>
    public class PKTestingReconstructError
    {
        public PKTestingReconstructError(PKTestingReconstructErrorType errorType, string message)
        {
            ErrorType = errorType;
            Message = message;
        }

        public PKTestingReconstructErrorType ErrorType { get; private set; }
        public string Message { get; private set; }
    }
}
