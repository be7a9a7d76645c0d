// Written from its callers (ZALDETIA.BaseQuoteHeaderCustomControl's BrileLinControl).
using System;
using System.Windows.Forms;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.IASIQuoteHeader
{
    /// <summary>
    /// The base of a customer's custom quote header control. Its host hands it the app object, the
    /// programming points and the quote, asks it for its header XML and tells it of line and header
    /// field changes; the control reports a changed field and a dirty quote back through the base.
    /// </summary>
    public abstract class ABaseQuoteHeaderCustomControl : UserControl
    {
        protected clsApplicationObject m_oAppObject;
        protected clsQuotation m_oQuote;
        protected AProgrammingPoints m_programmingPoints;

        public virtual clsApplicationObject appObject
        {
            get { return m_oAppObject; }
            set { m_oAppObject = value; }
        }

        public AProgrammingPoints ProgrammingPoints
        {
            get { return m_programmingPoints; }
            set { m_programmingPoints = value; }
        }

        public virtual clsQuotation Quote
        {
            get { return m_oQuote; }
            set { m_oQuote = value; }
        }

        /// <summary>The control's fields as XML, kept in the quote header's customcontrol node.</summary>
        public abstract string QuoteHeaderXML { get; }

        /// <summary>Fills the control's fields for the quote, from the XML it wrote before.</summary>
        public abstract void UpdateQuoteHeader(IBaseQuoteHeaderCustomControlParams param);

        public virtual void LineItemAdded(Guid LineItemMasterID) { }

        public virtual void LineItemEdited(Guid LineItemMasterID) { }

        public virtual void LineItemDeleted(Guid LineItemMasterID) { }

        /// <summary>A header field changed; false stops what would follow.</summary>
        public virtual bool AfterQuoteHeaderFieldValueChange(AfterQuoteHeaderFieldValueChangeParam oParam)
        {
            return true;
        }

        /// <summary>The quote has unsaved changes.</summary>
        protected void OnQuoteSetDirty()
        {
            if (m_oQuote != null)
            {
                m_oQuote.OnSetQuoteDirty(true, m_oQuote);
            }
        }

        /// <summary>One of the control's own fields changed: the control and the programming points hear of it.</summary>
        protected void OnFieldValueChanged(Control FieldChanged)
        {
            AfterQuoteHeaderFieldValueChangeParam oParam = new AfterQuoteHeaderFieldValueChangeParam(m_oAppObject, m_oQuote, FieldChanged);
            AfterQuoteHeaderFieldValueChange(oParam);
            if (m_programmingPoints != null)
            {
                m_programmingPoints.AfterQuoteHeaderFieldValueChange(oParam);
            }
        }
    }
}
