using System.Collections.Generic;
using System.Windows.Forms;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
    /// <summary>
    /// The custom functions of a rule type (and, for a pricing rule, of its price book), written from
    /// the rule details form's call in plainest form: their names, kinds and descriptions listed.
    /// The rule details form takes the edit lock and reloads its lists after it closes.
    /// </summary>
    public class frmCustomFunctions : Form
    {
        public frmCustomFunctions(SimpleRuleTypes ruleType, int priceBookID, bool readOnly, PKChangeControl changeControl, IEditorDataAccess dataAccess)
        {
            CustomFunctionTypes actionType, conditionType, valueType;
            CustomFunction.GetCustomFunctionTypesForRuleType(ruleType, out actionType, out conditionType, out valueType);

            var list = new ListView { Name = "lvFunctions", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
            list.Columns.Add("Name", 200);
            list.Columns.Add("Type", 120);
            list.Columns.Add("Description", 300);
            var types = new List<CustomFunctionTypes> { actionType, conditionType, valueType };
            foreach (CustomFunction function in dataAccess.GetCustomFunctions(types, priceBookID, true, true).Values)
                list.Items.Add(new ListViewItem(new[] { function.Name, function.Type.ToString(), function.Description }));

            var close = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add(list);
            Controls.Add(close);
            CancelButton = close;
            Text = "Custom Functions - " + ruleType;
            Width = 640;
            Height = 400;
        }
    }
}
