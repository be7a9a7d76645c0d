using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The tester that the editor's NFRC configuration opens on its extra code rules: the user picks a
    /// product line of the database's ratings and types a manufacturer product code; Test runs the
    /// rules that apply to that line on the code, as NFRCHelper does when it rates the lines (with
    /// the configured custom logic), and lists the code that remains and the extra codes found.
    /// </summary>
    public class FormNFRCTestExtraCodes : Form
    {
        private readonly List<ManufacturerProductCodeRule> rules;
        private readonly EditorAppObject appObject;
        private readonly ComboBox cboProductLine = new ComboBox { Name = "cboProductLine" };
        private readonly TextBox txtCode = new TextBox { Name = "txtCode" };
        private readonly ListBox lstResults = new ListBox { Name = "lstResults" };

        public FormNFRCTestExtraCodes(Icon icon, List<string> productLines, List<ManufacturerProductCodeRule> rules, EditorAppObject appObject)
        {
            this.rules = rules;
            this.appObject = appObject;
            Icon = icon;
            Text = "Test Extra Code Rules";
            ClientSize = new Size(360, 330);
            foreach (string line in productLines)
                cboProductLine.Items.Add(line);
            Controls.Add(new Label { Text = "Product Line", Left = 10, Top = 13, Width = 100 });
            cboProductLine.SetBounds(110, 10, 240, 21);
            Controls.Add(new Label { Text = "Product Code", Left = 10, Top = 41, Width = 100 });
            txtCode.SetBounds(110, 38, 240, 20);
            var butTest = new Button { Name = "butTest", Text = "Test" };
            butTest.SetBounds(275, 65, 75, 23);
            butTest.Click += butTest_Click;
            lstResults.SetBounds(10, 95, 340, 195);
            var butClose = new Button { Text = "Close", DialogResult = DialogResult.Cancel };
            butClose.SetBounds(275, 298, 75, 23);
            Controls.AddRange(new Control[] { cboProductLine, txtCode, butTest, lstResults, butClose });
            AcceptButton = butTest;
            CancelButton = butClose;
        }

        private void butTest_Click(object sender, System.EventArgs e)
        {
            string productLine = cboProductLine.Text;
            var data = new ManufacturerProductCodeRuleData(txtCode.Text, CreateCustomLogic(), null, null);
            data.ApplyRules(ManufacturerProductCodeRule.GetRulesForProductLine(rules, productLine.Split('-')[0], productLine));
            lstResults.Items.Clear();
            lstResults.Items.Add("Remainder: " + data.WorkingManufacturerProductCode);
            for (int i = 1; i < data.ExtraCodeValues.Length; i++)
                if (data.ExtraCodeValues[i] != null)
                    lstResults.Items.Add("Extra code " + i + ": " + data.ExtraCodeValues[i]);
        }

        /// <summary>The configured custom logic, as NFRCHelper loads it; none when not configured.</summary>
        private PKToolsCustomLogic CreateCustomLogic()
        {
            if (appObject == null || string.IsNullOrEmpty(appObject.Config.PKToolsCustomLogicAssembly) || string.IsNullOrEmpty(appObject.Config.PKToolsCustomLogicClass))
                return null;
            var customLogic = (PKToolsCustomLogic)Assembly.Load(appObject.Config.PKToolsCustomLogicAssembly).CreateInstance(appObject.Config.PKToolsCustomLogicClass);
            if (customLogic != null)
            {
                customLogic.Initialize(appObject.Config);
                customLogic.AfterInitialization();
            }
            return customLogic;
        }
    }
}
