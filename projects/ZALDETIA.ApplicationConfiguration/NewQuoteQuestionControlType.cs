namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The control that answers a new quote question.</summary>
    public enum NewQuoteQuestionControlType
    {
        NoControl,
        Date,
        DropDown,
        TextBox
    }
}
