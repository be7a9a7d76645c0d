/*
 * Drives EditComponentsForm through its named controls and tool strip buttons to check how it
 * shows, edits and validates line and radius components. Open fills the form's Components and
 * Properties lists and shows the form, either in quick edit for one selected component or in list
 * edit. The tests type into its combo boxes, click OK or tool buttons, and then check the
 * components themselves, which the form changes in place. CheckedForm subclasses the form only to
 * reach its detail check.
 */
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLDesigner.Controls.Forms;
using Xunit;

namespace ZALDETIA.EDMLDesigner.Controls.Tests
{
    public class EditComponentsFormTests
    {
        private static StartPointEndPointLineComponent Line(string id)
        {
            // The line runs from (3,4) to (0,0), a 3-4-5 triangle, so the form shows a length of
            // 5.
            return new StartPointEndPointLineComponent(
                new TwoDimensionalPoint(new StaticValue("3", "Double"), new StaticValue("4", "Double")),
                new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double"))) { ID = id };
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        private static ToolStripItem Tool(Control parent, string name)
        {
            // A tool button may sit on either of two tool strips, and Single fails if the name is
            // on neither strip or on both.
            return parent.Controls.Find("toolStrip1", true).Concat(parent.Controls.Find("toolStrip2", true)).Cast<ToolStrip>()
                .SelectMany(t => t.Items.Cast<ToolStripItem>()).Single(i => i.Name == name);
        }

        /// <summary>Opened as the model control opens it: quick edit of the selected component over the model's lists.</summary>
        private static EditComponentsForm Open(bool quickEdit, AComponent selected, AComponent[] components, params AProperty[] properties)
        {
            var form = new EditComponentsForm(quickEdit, selected);
            // The lists are filled before Show, so the form has them when it loads.
            foreach (AComponent c in components)
                form.Components.Add(c);
            foreach (AProperty p in properties)
                form.Properties.Add(p);
            form.Show();
            return form;
        }

        [Fact]
        public void QuickEditBindsTheSelectedLinesLengthToAModelProperty()
        {
            var line = Line("Line 1");
            var width = new CustomProperty("Width", "Double");
            EditComponentsForm form = Open(true, line, new AComponent[] { Line("Line 0"), line }, new CustomProperty("Height", "Double"), width);

            ComboBox length = Find<ComboBox>(form, "cbxLineLength");
            Assert.Same(line, form.GetSelectedComponent());
            Assert.Equal("5", length.Text);
            // Choosing the Width property in the length box replaces the typed length with a
            // binding.
            length.SelectedItem = width;
            Find<Button>(form, "btnOK").PerformClick();

            Assert.Equal(DialogResult.OK, form.DialogResult);
            // After OK the line itself holds the binding, which shows that the form edits the
            // component object in place.
            Assert.Same(width, Assert.IsType<PropertyBindingValue>(line.Length).TargetProperty);
        }

        [Fact]
        public void ListEditSavesATypedRadiusAsAStaticValueAndRemovalSelectsTheNextComponent()
        {
            var arc = new BrabeRenRadiusStartEndRadiusComponentRadiusComponent(
                new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double")),
                new StaticValue("2", "Double"), new StaticValue("0", "Double"), new StaticValue("90", "Double")) { ID = "Arc 1" };
            var line = Line("Line 1");
            // With no component selected, list edit starts on the first one, the arc.
            EditComponentsForm form = Open(false, null, new AComponent[] { arc, line });

            Assert.Same(arc, form.GetSelectedComponent());
            ComboBox radius = Find<ComboBox>(form, "cbxRadiusRadius");
            Assert.Equal("2", radius.Text);
            // Edit makes the details editable before the typed radius is saved.
            Tool(form, "btnEdit").PerformClick();
            radius.Text = "7.5";
            Tool(form, "btnSaveComponentDetails").PerformClick();
            // The typed text is stored unchanged as a StaticValue.
            Assert.Equal("7.5", Assert.IsType<StaticValue>(arc.Radius).Value);

            // Removing the arc leaves only the line, and the line becomes selected.
            Tool(form, "btnRemove").PerformClick();
            Assert.Equal(new AComponent[] { line }, form.Components.ToArray());
            Assert.Same(line, form.GetSelectedComponent());
            form.Close();
        }

        [Fact]
        public void ALinesLengthIsTheDistanceBetweenItsPointsWhereTheyLieOnEitherSideOfTheAxes()
        {
            // From (-3,4) to (3,-4), dx is 6 and dy is -8, and sqrt(36 + 64) = 10, so the signs of
            // the coordinates must not shorten the length.
            var line = new StartPointEndPointLineComponent(
                new TwoDimensionalPoint(new StaticValue("-3", "Double"), new StaticValue("4", "Double")),
                new TwoDimensionalPoint(new StaticValue("3", "Double"), new StaticValue("-4", "Double"))) { ID = "Line 1" };
            EditComponentsForm form = Open(true, line, new AComponent[] { line });

            Assert.Equal("10", Find<ComboBox>(form, "cbxLineLength").Text);
            form.Close();
        }

        private class CheckedForm : EditComponentsForm
        {
            public CheckedForm(AComponent selected) : base(true, selected) { }
            /// <summary>
            /// Check exposes the form's AreDetailsValied to the test.
            /// </summary>
            public bool Check(out string message) { return AreDetailsValied(out message); }
        }

        [Fact]
        public void ALengthMustBeNumericAndALengthAngleLineMustHaveOne()
        {
            // The second argument, the length, is null, which is the missing value the check must
            // report.
            var line = new StartPointLengthAngleLineComponent(
                new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double")), null, new StaticValue("0", "Double")) { ID = "Line 1" };
            var form = new CheckedForm(line);
            form.Components.Add(line);
            form.Show();
            ComboBox length = Find<ComboBox>(form, "cbxLineLength");
            string message;

            // Empty, non-numeric and numeric text are checked in turn, and only 10 passes.
            length.Text = string.Empty;
            Assert.False(form.Check(out message));
            Assert.Contains("must be entered for the length", message);
            length.Text = "ten";
            Assert.False(form.Check(out message));
            Assert.Contains("must be a numeric value", message);
            length.Text = "10";
            Assert.True(form.Check(out message));
            form.Close();
        }
    }
}
