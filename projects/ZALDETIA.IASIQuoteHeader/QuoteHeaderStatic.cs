// Written from its callers (ZALDETIA.BaseQuoteHeaderCustomControl's BrileLinControl).
using System;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.IASIQuoteHeader
{
    /// <summary>The quote header's field rules: whether a configured header field shows, may be edited, and its caption.</summary>
    public static class QuoteHeaderStatic
    {
        /// <summary>
        /// Shown when configured visible; to dealers' users only when VisibleToAllUsers; to users
        /// holding its VisibleSecurity right; for the dealer client types and the quote types it names.
        /// </summary>
        public static bool GetControlVisibility(BaseQuoteHeaderField Field, DealerClientType DealerType, StandardQuoteHeaderFieldVisibilityOptions Options,
            clsUser User, ChildQuoteTypes ChildType)
        {
            if (!Field.Visible)
                return false;
            if (!Field.VisibleToAllUsers && (User == null || !User.Manufacturer))
                return false;
            if (!string.IsNullOrEmpty(Field.VisibleSecurity) && (User == null || !User.ValidateSecurity(Field.VisibleSecurity)))
                return false;
            if (DealerType != DealerClientType.NotSpecified && (Field.DealerClientTypes & (DealerClientTypeFlags)(int)DealerType) == 0)
                return false;
            if (!string.IsNullOrEmpty(Field.VisibleForQuoteTypes))
            {
                foreach (string sType in Field.VisibleForQuoteTypes.Split(','))
                {
                    ChildQuoteTypes eType;
                    if (Enum.TryParse(sType.Trim(), out eType) && eType == ChildType)
                        return true;
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// The field's controls (those passed) are enabled unless the quote is locked, the field locks
        /// once the quote is ordered, or it is read-only (ReadOnlyExternal: for dealers' users) and the
        /// user lacks its OverrideEditSecurity right.
        /// </summary>
        public static void SetFieldEnabled(BaseQuoteHeaderField Field, clsQuotation Quote, Control Button, bool QuoteLocked, bool Manufacturer,
            Control Picker, Control CheckBox, Control Control, Control Companion, clsUser User)
        {
            bool bReadOnly = Field.ReadOnly || (!Manufacturer && Field.ReadOnlyExternal);
            if (bReadOnly && !string.IsNullOrEmpty(Field.OverrideEditSecurity) && User != null && User.ValidateSecurity(Field.OverrideEditSecurity))
                bReadOnly = false;
            bool bEnabled = !bReadOnly && !QuoteLocked && !(Field.LockIfOrdered && Quote != null && Quote.Status == QuoteStatus.Ordered);
            foreach (Control oControl in new[] { Button, Picker, CheckBox, Control, Companion })
            {
                if (oControl != null)
                    oControl.Enabled = bEnabled;
            }
        }

        /// <summary>The field's name is its caption; a text box takes its maximum length (0: none).</summary>
        public static void SetFieldDisplay(BaseQuoteHeaderField Field, Label Label, Control Control, ToolTip ToolTip)
        {
            Label.Text = Field.Name;
            TextBox oText = Control as TextBox;
            if (oText != null && Field.MaxLength > 0 && Field.MaxLength < int.MaxValue)
                oText.MaxLength = Field.MaxLength;
            if (ToolTip != null)
                ToolTip.SetToolTip(Control, Field.Name);
        }
    }

    /// <summary>Which header asks for a field's visibility (ZALDETIA.BaseQuoteHeaderCustomControl's custom header asks as Alphawin).</summary>
    public enum StandardQuoteHeaderFieldVisibilityOptions
    {
        Alphawin,
    }
}
