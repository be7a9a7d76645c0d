namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The suggestion whose action a SuggestionTriggeredAction hook carries out.</summary>
    public class SuggestionInformation
    {
    }
}
