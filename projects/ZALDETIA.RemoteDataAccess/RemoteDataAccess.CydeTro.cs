using System;
using TormeVex;
using WeltaRia.WebCommon;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>The quote service calls a customer's programming points (CydeTro) make.</summary>
    public partial class RemoteDataAccess
    {
        /// <summary>The client's notes (the one note when NoteID is set) into ClientNotes.</summary>
        public ReturnCodes FillClientNotes(ref ClientNoteList ClientNotes, Guid NoteID, Guid ClientID)
        {
            ClientNote[] aNotes = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.FillClientNotes(m_oUser.UserID, NoteID, ClientID, ref aNotes);
            }
            ClientNotes = new ClientNoteList();
            if (aNotes != null)
                ClientNotes.AddRange(aNotes);
            return eResult;
        }

        /// <summary>The server's current time.</summary>
        public ReturnCodes GetServerTimeStamp(ref DateTime TimeStamp)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetServerTimeStamp(ref TimeStamp);
            }
        }
    }
}
