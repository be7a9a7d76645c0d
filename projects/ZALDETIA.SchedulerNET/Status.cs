namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers: an entry of FormChangeRunStatus's status list, a
    /// production run status's name and value; the list shows its name.
    /// </summary>
    public class Status
    {
        public string DisplayName { get; set; }
        public int Value { get; set; }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
