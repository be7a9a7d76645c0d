/*
 * Builds its form from the property names in s_asFields by reflection: the constructor reads each
 * UnitTestOptions property into a matching input, and Save writes the inputs back through the same
 * names.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace WeltaRia
{
    /// <summary>
    /// Adds or edits a unit-test template (WeltaRia.Client's FormUnitTestTemplates): its name, what each run
    /// checks and reports, and where the automated report goes. OK writes the fields into the
    /// options; the caller saves them. The template's user and client are not edited here.
    /// </summary>
    public class FormAddEditUnitTestTemplate : Form
    {
        /// <summary>
        /// Each name must be a public UnitTestOptions property; its value's type picks the input,
        /// bool a check box, int a number box, anything else a text box.
        /// </summary>
        private static readonly string[] s_asFields = { "Name", "NumberOfConfigurations", "Active", "UnitVisibleOnTreeOnly", "CheckStandards", "BomGeneration",
            "CallSizeVsLimitationRange", "LeadtimeCalculations", "ShowHardLimitations", "ShowSoftLimitations", "AutomatedTestingReportEmailRecipients",
            "AutomatedTestingReportFromEmailAddress", "AutomatedTestingReportEmailSubject" };

        private readonly UnitTestOptions m_oOptions;
        /// <summary>
        /// Two columns, so each label and its input share a row.
        /// </summary>
        private readonly TableLayoutPanel m_oFields = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true };

        public FormAddEditUnitTestTemplate(UnitTestOptions options, clsApplicationObject appObject, bool serializedOptions, bool allBrandsAllowed, PKToolsConfig toolsConfig)
        {
            m_oOptions = options;
            // A negative template ID gets the Add title, any other the Edit title.
            Text = options.UnitTestTemplateID < 0 ? "Add Unit Test Template" : "Edit Unit Test Template";
            Width = 520;
            Height = 480;
            foreach (string name in s_asFields)
            {
                object value = typeof(UnitTestOptions).GetProperty(name).GetValue(options);
                // Maximum is set before Value in the initializer, because NumericUpDown rejects a
                // Value above its default maximum of 100.
                Control input = value is bool ? new CheckBox { Checked = (bool)value } : value is int ? new NumericUpDown { Maximum = int.MaxValue, Value = (int)value } : (Control)new TextBox { Text = (string)value, Width = 300 };
                // Save finds the input again by this name; the labels carry none.
                input.Name = name;
                m_oFields.Controls.Add(new Label { Text = name, AutoSize = true });
                m_oFields.Controls.Add(input);
            }
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            Panel buttons = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            buttons.Controls.Add(ok);
            buttons.Controls.Add(cancel);
            Controls.Add(m_oFields);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            // Only OK writes back; Cancel leaves the options as they were.
            ok.Click += delegate { Save(); };
        }

        /// <summary>Writes each field's value into the options.</summary>
        public void Save()
        {
            foreach (string name in s_asFields)
            {
                Control input = m_oFields.Controls[name];
                PropertyInfo property = typeof(UnitTestOptions).GetProperty(name);
                // The number box's decimal Value is converted to the property's int; a text box's
                // text goes in as a string.
                property.SetValue(m_oOptions, input is CheckBox ? ((CheckBox)input).Checked : input is NumericUpDown ? (object)Convert.ToInt32(((NumericUpDown)input).Value) : input.Text);
            }
        }
    }
}
