using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public abstract partial class AProgrammingPoints
    {
        /// <summary>After a quote is saved, in the form a customer's programming points (CydeTro) override.</summary>
        public virtual bool AfterQuoteSave(clsQuotation oQuote, clsApplicationObject oAppObject) { return true; }
        /// <summary>After a quote is closed.</summary>
        public virtual bool AfterCloseQuote(CloseQuoteInfo Param) { return true; }
        /// <summary>When the quote's lines are found out of date, for the reason given.</summary>
        public virtual bool LineItemsOutOfDate(LineItemsOutOfDateInfo LineItemsOutOfDateInfo) { return true; }
    }
}
