using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The clients a search found.</summary>
    public class ClientSearchInformationList : List<ClientSearchInformation>
    {
    }
}
