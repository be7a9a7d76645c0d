namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>Raised by the client search with the chosen search type and the fields it filters on.</summary>
    public delegate void ClientSearchEventHandler(object sender, SearchClientFilterType searchType, string[] searchFields, System.EventArgs e);
}
