/*
 * Supplies the default special-order dialogs and a few special-order rules. BaseSpecialOrder loads
 * a line item's notes and approval through either Initialize overload. On OK it writes them back
 * and records whether the approval changed; the read-only form only shows the notes. The static
 * helpers use the user's rights and manufacturer flag to decide who may edit special-order units,
 * when a quote returns to Work after engineering, and what a copy keeps of its approval.
 */
using System;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration.CustomProcess;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.SpecialOrder
{
    /// <summary>
    /// The built-in special-order screen (used when the configuration names no SpecialOrderClass): the line item's
    /// special-order notes and its approval; OK hands the edited line back.
    /// </summary>
    public class BaseSpecialOrder : Form, ICustomProcess
    {
        private readonly TextBox m_oChanges = new TextBox { Multiline = true, Dock = DockStyle.Fill };
        private readonly CheckBox m_oApproved = new CheckBox { Text = "Approved", Dock = DockStyle.Bottom };
        /// <summary>
        /// The item Apply writes; Show sets it to the matching item inside the master when there is
        /// one.
        /// </summary>
        private clsLineItem m_oLineItem;

        public event EventHandler<WorkflowEventArgs> CancelEngineering;
        public event EventHandler<WorkflowEventArgs> CompleteCustomTask;

        public clsLineItemMaster LineItemMaster { get; private set; }
        public bool QuoteOrdered { get; private set; }
        /// <summary>
        /// Set only by Apply: true when the approval check box differs from what the item had.
        /// </summary>
        public bool UpdateQuoteStatus { get; private set; }

        public BaseSpecialOrder()
        {
            Text = "Special Order";
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            // Because the button carries DialogResult.OK, a modal form closes after this click, so
            // the item is already updated when the caller gets OK.
            ok.Click += (sender, e) => Apply();
            // Docking runs from the last-added control back to the first: the button takes the
            // bottom edge, the check box sits above it, and the fill box, added first, gets the
            // rest.
            Controls.Add(m_oChanges);
            Controls.Add(m_oApproved);
            Controls.Add(ok);
            AcceptButton = ok;
        }

        public void Initialize(clsApplicationObject appObject, clsQuotation quote, ref clsLineItemMaster line, clsLineItem lineItem, bool forbidSpecLineEditing, AProgrammingPoints programmingPoints, bool forceCopy)
        {
            Show(line, lineItem, forbidSpecLineEditing);
        }

        public void Initialize(clsApplicationObject appObject, clsLineItem lineItem, Guid lineItemMasterID, string lineNumber, string quoteNumber, Guid clientID, Guid quoteID, Guid userID,
            CustomProcessStep step, CustomProcessConfiguration configuration, bool forbidSpecLineEditing, ref clsLineItemMaster line, clsQuotation quote, CustomProcessStepDynamic stepDynamic, AProgrammingPoints programmingPoints)
        {
            Text = "Special Order - " + quoteNumber + " line " + lineNumber;
            // With no step of either kind the screen opens read-only, whatever
            // forbidSpecLineEditing says.
            Show(line, lineItem, forbidSpecLineEditing || (step == null && stepDynamic == null));
        }

        /// <summary>
        /// An overload beside Form.Show: it fills and locks the controls but does not display the
        /// form.
        /// </summary>
        private void Show(clsLineItemMaster line, clsLineItem lineItem, bool readOnly)
        {
            LineItemMaster = line;
            // Edits land on the item held in the master that is handed back; when the master has
            // no item with the same ID, the passed item is edited instead.
            m_oLineItem = line.GetAllLineItems().Find(item => item.LineItemID == lineItem.LineItemID) ?? lineItem;
            m_oChanges.Text = m_oLineItem.SpecialOrderChangesDocument;
            m_oApproved.Checked = m_oLineItem.SpecialOrderApproval;
            m_oChanges.ReadOnly = readOnly;
            m_oApproved.Enabled = !readOnly;
        }

        private void Apply()
        {
            // Compared before the writes below, or both sides would always match; e.g. stored
            // false and box checked gives true.
            UpdateQuoteStatus = m_oLineItem.SpecialOrderApproval != m_oApproved.Checked;
            m_oLineItem.SpecialOrderChangesDocument = m_oChanges.Text;
            m_oLineItem.SpecialOrderApproval = m_oApproved.Checked;
        }
    }

    /// <summary>The built-in read-only special-order screen: the line item's special-order notes.</summary>
    public class BaseSpecialOrderReadOnly : Form, ICustomProcessReadOnly
    {
        private readonly TextBox m_oChanges = new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill };

        public clsLineItemMaster LineItemMaster { get; private set; }

        public BaseSpecialOrderReadOnly()
        {
            Text = "Special Order";
            Controls.Add(m_oChanges);
            Controls.Add(new Button { Text = "Close", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom });
        }

        public void Initialize(clsApplicationObject appObject, clsQuotation quote, ref clsLineItemMaster line, clsLineItem lineItem, AProgrammingPoints programmingPoints)
        {
            // Shows the passed item's notes, with no lookup in the master.
            LineItemMaster = line;
            m_oChanges.Text = lineItem.SpecialOrderChangesDocument;
        }

        public void Initialize(clsQuotation quote, clsLineItem lineItem, ref clsLineItemMaster line, clsApplicationObject appObject, AProgrammingPoints programmingPoints, CustomProcessConfiguration configuration)
        {
            Initialize(appObject, quote, ref line, lineItem, programmingPoints);
        }
    }

    /// <summary>A step the user may act on, with the status it waits in.</summary>
    public class StatusData
    {
        public SpecialOrderStatus status;
        public string name;
        public CustomProcessStep Step;
    }

    public class StatusDataDynamic
    {
        public int status;
        public string name;
        public CustomProcessStepDynamic Step;
    }

    public static class SpecialOrderHelper
    {
        /// <summary>Special-order units are edited by engineers and users with the special-order right.</summary>
        public static bool CanEditSpecialOrderUnit(clsApplicationObject appObject)
        {
            return appObject.User.ValidateSecurity("Engineer") || appObject.User.ValidateSecurity("EditSpecialOrder");
        }

        /// <summary>A quote back from engineering is worked on again once every special-order line is approved.</summary>
        public static void UpdateQuoteAfterEngineering(clsQuotation quote, clsApplicationObject appObject)
        {
            foreach (clsLineItemMaster line in quote.LineItemMasters)
            {
                foreach (clsLineItem item in line.GetAllLineItems())
                {
                    // The first unapproved special-order item ends the method with the status
                    // unchanged; a quote without special-order items goes on to the status check.
                    if (item.SpecialOrderUnit && !item.SpecialOrderApproval)
                        return;
                }
            }
            // Only WorkingWithEngineering moves to Work; any other status stays.
            if (quote.Status == QuoteStatus.WorkingWithEngineering)
                quote.Status = QuoteStatus.Work;
        }
    }

    public static class SpecialOrderShared
    {
        /// <summary>A copied special-order line loses its approval (the copy is reviewed again) unless the user is the manufacturer.</summary>
        public static bool RemoveSpecialOrderApprovalOnCopy(clsLineItemMaster line, clsApplicationObject appObject)
        {
            // True means remove the approval: it needs both a special-order unit and a
            // non-manufacturer user.
            return line.HasSpecialOrderUnit() && !appObject.User.Manufacturer;
        }

        /// <summary>A copied quote's special-order lines lose their approval (ParadigmPlus's copy and alternate), as each line's does.</summary>
        public static bool RemoveSpecialOrderApprovalOnCopy(clsQuotation quote, clsApplicationObject appObject)
        {
            return quote.HasSpecialOrderLines() && !appObject.User.Manufacturer;
        }

        /// <summary>The manufacturers of a copied special-order line stay approved for the manufacturer's own users.</summary>
        public static bool ResetSpecialOrderBOMOnCopy(bool hasSpecialOrderUnit, clsApplicationObject appObject)
        {
            // The flag is passed in, not read from a line; for a line with a unit, a manufacturer
            // gets true here and false from RemoveSpecialOrderApprovalOnCopy, and any other user
            // gets the reverse.
            return hasSpecialOrderUnit && appObject.User.Manufacturer;
        }
    }
}
