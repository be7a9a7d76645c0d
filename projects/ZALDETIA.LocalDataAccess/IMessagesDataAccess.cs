using System;
using System.Collections.Generic;
using System.Xml;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.IDataAccess
{
    /// <summary>
    /// The message queue of the user and the quote updates that its messages carry: kept in the
    /// local store or in the server database.
    /// </summary>
    public interface IMessagesDataAccess : IDisposable
    {
        bool SaveMessages(List<Message> alMessages);

        void DeleteLocalMessagesWithReasonCode(int iCodeForMessagesToDelete);

        int GetUnreadMessageCount();

        QuoteStatus GetQuoteStatus(Guid QuoteID);

        bool UpdateQuoteFields(XmlNode quoteNode, Guid QuoteID, IFormatProvider format);

        List<Message> GetMessagesForQuote(Guid QuoteID);

        Message GetNextMessage();

        bool UpdateLeadTime(Guid QuoteID, XmlNode LineItemMasters);

        MessageList GetDisplayMessages();

        bool DeleteAllMessages();

        bool DeleteMessage(Guid MessageID);

        void UpdateQuoteDirtyBit(Guid QuoteID, LocalQuoteDirtyBit DirtyBit);

        bool UpdateMessage(Message m);
    }
}
