// Written from its callers (ZALDETIA.BaseQuoteHeaderCustomControl's AlveVioCustomParadigmConfig and BrileLinControl).
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using ZALDETIA.User;

namespace ZALDETIA.IASIQuoteHeader
{
    /// <summary>
    /// The options of a custom header's drop list, from the custom configuration: each child
    /// element's text, offered to users holding the right in its Security attribute (all when empty).
    /// </summary>
    public class ComboBoxOptionList : List<ComboBoxOption>
    {
        public void LoadSerialization(XmlElement element)
        {
            Clear();
            foreach (XmlNode node in element.ChildNodes)
            {
                XmlElement option = node as XmlElement;
                if (option != null)
                {
                    Add(new ComboBoxOption { Text = option.InnerText.Trim(), Security = option.GetAttribute("Security") });
                }
            }
        }

        /// <summary>Fills the list with the options the user may choose, after an empty first item when AddBlank.</summary>
        public void PopulateComboBox(ComboBox comboBox, clsUser user, bool AddBlank)
        {
            comboBox.Items.Clear();
            if (AddBlank)
            {
                comboBox.Items.Add(string.Empty);
            }
            foreach (ComboBoxOption option in this)
            {
                if (string.IsNullOrEmpty(option.Security) || (user != null && user.ValidateSecurity(option.Security)))
                {
                    comboBox.Items.Add(option.Text);
                }
            }
        }

        /// <summary>Selects the item of that text; the first item when none has it.</summary>
        public void SetComboBoxOption(ComboBox comboBox, string text)
        {
            int index = comboBox.FindStringExact(text);
            comboBox.SelectedIndex = index >= 0 ? index : (comboBox.Items.Count > 0 ? 0 : -1);
        }
    }

    public class ComboBoxOption
    {
        public string Text { get; set; }
        public string Security { get; set; }
    }
}
