/*
 * Basic outcome of an operation: a success flag and a message.
 */
namespace WeltaRiaEditor
{
    public class AOperationResult
    {
        public bool Success { get; set; }
        public string Message { get; set; }
    }
}
