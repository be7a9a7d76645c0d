using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;

namespace WeltaRia.ClientApplication
{
    public partial class Form1
    {
        /// <summary>
        /// The customer menu: the entries the programming points add (GetCustomMenuOptions), shown when
        /// there are any. An entry runs between BeforeCustomMenuOptionClickEvent, which may stop it, and
        /// AfterCustomMenuOptionClickEvent, whose created quotes join the project tree.
        /// </summary>
        private void AddCustomMenuOptions()
        {
            List<CustomerCPMenuOption> oOptions = m_oProgrammingPoints.GetCustomMenuOptions(new GetCustomerCPMenuOptionsParameters(AppObject));
            if (oOptions == null || oOptions.Count == 0)
                return;
            MenuItem oCustomer = mainMenu1.MenuItems.Add("&Customer");
            foreach (CustomerCPMenuOption oOption in oOptions)
                oCustomer.MenuItems.Add(oOption.Name, (sender, e) => OnCustomMenuOptionClick(oOption, sender, e));
        }

        private void OnCustomMenuOptionClick(CustomerCPMenuOption Option, object sender, EventArgs e)
        {
            List<clsQuotation> oOpenQuotes = m_oCQ.Values.Select(q => q.oCurrentOpenQuote).ToList();
            if (!m_oProgrammingPoints.BeforeCustomMenuOptionClickEvent(new BeforeCustomMenuOptionClickEventInfo(AppObject, Option, oOpenQuotes) { SimpleQuoteOperations = oSQO }))
                return;
            Option.ClickEvent(sender, e);
            AfterCustomMenuOptionClickEventInfo oAfter = new AfterCustomMenuOptionClickEventInfo(AppObject);
            m_oProgrammingPoints.AfterCustomMenuOptionClickEvent(oAfter);
            projectControl1.AddRecentQuotes(new ArrayList(oAfter.IDsOfQuotesCreated));
        }
    }
}
