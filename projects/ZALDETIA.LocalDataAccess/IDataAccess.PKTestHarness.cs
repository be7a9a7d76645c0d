using System;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The client and price book members the PK test harness asks of the quote store; the server data access holds them.</summary>
    public partial interface IDataAccess
    {
        TormeVex.clsPriceBookList GetPriceBooks(bool ShowAll, Guid ClientID, DateTime effectiveDate);
        TormeVex.Preferences.QuotingPreferences GetClientPreferences(Guid ClientID);
        TormeVex.Quotation.MarkupTypes GetClientMarkupType(Guid ClientID);
        TormeVex.NameValue.NameGUIDList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID, TormeVex.ClientFilter filter);
        /// <summary>The clients whose fields equal the search's texts (TorraTo's suggestion reads a client's row; the server data access holds it).</summary>
        System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, TormeVex.NameValue.SqlSearchList searchFields);
    }
}
