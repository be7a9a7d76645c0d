namespace TormeVex
{
    /// <summary>A reason a quote header can't be saved, as the header's controls report it.</summary>
    public class QuoteHeaderError
    {
        public string Message { get; set; }
        public ErrorTypes ErrorType { get; set; }

        public static QuoteHeaderError CreateQuoteHeaderError(string Message, ErrorTypes ErrorType)
        {
            return new QuoteHeaderError { Message = Message, ErrorType = ErrorType };
        }
    }

    public class QuoteHeaderErrorList : System.Collections.Generic.List<QuoteHeaderError>
    {
    }
}
