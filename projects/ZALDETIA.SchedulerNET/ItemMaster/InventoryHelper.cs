using System;
using System.Globalization;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.InventoryManager.CommonLibrary
{
    /// <summary>Written from its callers (AddEditItemMaster): the item master's BOM and number helpers.</summary>
    public static class InventoryHelper
    {
        /// <summary>
        /// A special order's BOM: one line item whose common bill holds the part itself once, so
        /// ordering the item orders the part ("child of self").
        /// </summary>
        public static string CreateBomXMLforPTO(string PartCode)
        {
            MultilevelBom bom = new MultilevelBom(PartCode) { SpecialOrder = true };
            bom.Parts.Add(new MultilevelBomPart(PartCode, 1, true));
            return @"<LineItemBOM Value=""" + Guid.NewGuid() + @""" Multi=""True""><CommonBOMS><BOM>" + bom.GetSerialization().Trim()
                + "</BOM></CommonBOMS><Windows /></LineItemBOM>";
        }
    }

    /// <summary>Written from its callers (AddEditItemMaster): number entry checks.</summary>
    public static class MathLib
    {
        /// <summary>Marks the box with an error when its text is not a number; clears the mark when it is.</summary>
        public static void ParseFloat(ref TextBox Box, ref ErrorProvider Errors)
        {
            float value;
            bool number = Box.Text.Trim().Length == 0 || float.TryParse(Box.Text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out value);
            Errors.SetError(Box, number ? string.Empty : "Enter a number.");
        }
    }
}
