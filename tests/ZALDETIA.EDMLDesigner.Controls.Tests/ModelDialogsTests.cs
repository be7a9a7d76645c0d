/*
 * Drives the designer's add-component, add-connection-point, property-details and child-model
 * forms, the model control and two list controls the way a user would. Forms are shown so that
 * their child controls and handles exist. Controls are found by name anywhere below the form.
 * Mouse and key input is delivered by calling the controls' protected event methods through
 * reflection. Most tests build EDML elements, hand them to one form or control, act on its inner
 * controls, and then check the elements the form produced or changed.
 */
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl;
using ZALDETIA.EDMLDesigner.Controls.Forms;
using ZALDETIA.EDMLDesigner.Controls.GenericDEC;
using ZALDETIA.EDMLDesigner.Controls.MoleculeControls;
using ZALDETIA.EDMLDesigner.Controls.TritaryElementControls;
using Xunit;

namespace ZALDETIA.EDMLDesigner.Controls.Tests
{
    /// <summary>The model control's dialogs, opened as the model control opens them.</summary>
    public class ModelDialogsTests
    {
        /// <summary>
        /// Searches every level below parent, not only its direct children. Single throws unless
        /// exactly one control has the name, so a test fails at once if the layout gains a
        /// duplicate or loses the control. The cast then fails if the control has a different type.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>
        /// Calls one of Control's protected On… methods by name through reflection. The control's
        /// own handlers then run synchronously, as if Windows had delivered the event, and no
        /// message loop is needed.
        /// </summary>
        private static void Raise(Control control, string method, System.EventArgs e)
        {
            typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
        }

        /// <summary>
        /// Sends a down and then an up at the same spot, which forms one left click. The point is
        /// in the control's pixel coordinates, and the int casts drop any fractions, so (10.7, 5.2)
        /// becomes (10, 5).
        /// </summary>
        private static void Click(Control control, PointF at)
        {
            MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, (int)at.X, (int)at.Y, 0);
            Raise(control, "OnMouseDown", e);
            Raise(control, "OnMouseUp", e);
        }

        [Fact]
        public void AStartAndEndPointLineIsDrawnWithTwoClicks()
        {
            AddComponentForm form = new AddComponentForm();
            form.NewComponentType = AddComponentControl.NewComponentTypes.StartPointEndPointLine;
            // Showing the form creates its handles and lays it out, so the renderer has its real
            // Height before the clicks are placed.
            form.Show();
            ComponentRenderControl renderer = Find<ComponentRenderControl>(form, "oComponentRenderer");
            Button add = Find<Button>(form, "btnAdd");
            // Add stays disabled until the dialog has a component to return.
            Assert.False(add.Enabled);

            // Y is measured up from the renderer's bottom edge: a click at x 10, 20 pixels above
            // the bottom, is expected to give the start point (10, 20). The first click alone
            // creates no component.
            Click(renderer, new PointF(10, renderer.Height - 20));
            Assert.Null(form.NewComponent);
            // The second click, at x 40 and 60 pixels above the bottom, completes the line with
            // end point (40, 60).
            Click(renderer, new PointF(40, renderer.Height - 60));

            StartPointEndPointLineComponent line = Assert.IsType<StartPointEndPointLineComponent>(form.NewComponent);
            Assert.Equal("10", line.StartPoint.X.GetValue());
            Assert.Equal("20", line.StartPoint.Y.GetValue());
            Assert.Equal("40", line.EndPoint.X.GetValue());
            Assert.Equal("60", line.EndPoint.Y.GetValue());
            // Exactly one component is handed to the renderer for preview.
            Assert.Single(form.RenderComponents);
            Assert.True(add.Enabled);
            // Pressing the enabled Add button is expected to close the dialog with OK.
            add.PerformClick();
            Assert.Equal(DialogResult.OK, form.DialogResult);
            form.Dispose();
        }

        [Fact]
        public void AStartPointLengthAndAngleLineTakesItsLengthFromTheSecondClick()
        {
            AddComponentForm form = new AddComponentForm();
            form.NewComponentType = AddComponentControl.NewComponentTypes.StartPointLengthAngleLine;
            form.Show();
            ComponentRenderControl renderer = Find<ComponentRenderControl>(form, "oComponentRenderer");

            Click(renderer, new PointF(10, renderer.Height - 20));
            // Uses the same clicks as the two-point line. The length is the distance from (10, 20)
            // to (40, 60): dx 30 and dy 40 give √(900 + 1600) = 50.
            Click(renderer, new PointF(40, renderer.Height - 60));

            StartPointLengthAngleLineComponent line = Assert.IsType<StartPointLengthAngleLineComponent>(form.NewComponent);
            Assert.Equal("10", line.StartPoint.X.GetValue());
            Assert.Equal("50", line.Length.GetValue());
            Assert.True(Find<Button>(form, "btnAdd").Enabled);
            form.Dispose();
        }

        [Fact]
        public void APropertysIDIsEditedOnItsCopyInTheMoleculeView()
        {
            StandardProperty width = new StandardProperty("Width", "Double", "m_Width", new StaticValue("36", "Double"));
            AdvancedGraphicalEditPropertyDetailsForm form = new AdvancedGraphicalEditPropertyDetailsForm();
            // Each entry pairs an element (Key) with its deep clone (Value). The form edits the
            // clone, and the last asserts check that the original keeps its ID.
            form.SourceProperties.Add(new System.Collections.Generic.KeyValuePair<AEDMLElement, AEDMLElement>(width, (AEDMLElement)width.DeepClone()));
            form.Show();

            MoleculeRenderControl molecule = Find<MoleculeRenderControl>(form, "oMoleculeRenderControl");
            // The single atom's bonded label ends with the property's ID after its last colon.
            Assert.Equal("Width", molecule.Atoms.Single().Electrons.First().BondedLabel.Text.Split(':').Last().Trim());
            // Clicking at the atom's location selects it, which fills the entry field group with
            // that property's fields.
            Click(molecule, molecule.Atoms.Single().Location);
            Assert.Single(molecule.SelectedAtoms);

            // Picks the field whose ID is "ID" from the one group that the selection shows.
            EntryFieldControl id = Find<EntryFieldGroupControl>(form, "oEntryFieldTest").EntryFieldGroups.Single().EntryFields.Single(f => f.ID == "ID");
            ComboBox value = Find<ComboBox>(id, "cbxValue");
            value.Text = "Depth";
            // Enter in the combo box commits its text to the selected property's clone.
            Raise(value, "OnKeyDown", new KeyEventArgs(Keys.Enter));

            Assert.Equal("Depth", ((AProperty)form.SourceProperties.Single().Value).ID);
            Assert.Equal("Width", width.ID);
            form.Dispose();
        }

        [Fact]
        public void WithTwoPropertiesInTheMoleculeViewTheFirstIsStillEditable()
        {
            StandardProperty width = new StandardProperty("Width", "Double", "m_Width", new StaticValue("36", "Double"));
            StandardProperty height = new StandardProperty("Height", "Double", "m_Height", new StaticValue("48", "Double"));
            AdvancedGraphicalEditPropertyDetailsForm form = new AdvancedGraphicalEditPropertyDetailsForm();
            form.SourceProperties.Add(new System.Collections.Generic.KeyValuePair<AEDMLElement, AEDMLElement>(width, (AEDMLElement)width.DeepClone()));
            form.SourceProperties.Add(new System.Collections.Generic.KeyValuePair<AEDMLElement, AEDMLElement>(height, (AEDMLElement)height.DeepClone()));
            form.Show();

            MoleculeRenderControl molecule = Find<MoleculeRenderControl>(form, "oMoleculeRenderControl");
            // The view holds one atom per source pair, in the order the pairs were added.
            Assert.Equal(2, molecule.Atoms.Count);
            // Selecting the first atom must load that atom's own fields, so the ID field reads
            // Width and not Height.
            Click(molecule, molecule.Atoms[0].Location);

            EntryFieldControl id = Find<EntryFieldGroupControl>(form, "oEntryFieldTest").EntryFieldGroups.Single().EntryFields.Single(f => f.ID == "ID");
            Assert.Equal("Width", Find<ComboBox>(id, "cbxValue").Text);
            form.Dispose();
        }

        [Fact]
        public void EnterInAPropertysFieldAppliesItThereAndLeavesTheDetailsFormOpen()
        {
            StandardProperty width = new StandardProperty("Width", "Double", "m_Width", new StaticValue("36", "Double"));
            AdvancedGraphicalEditPropertyDetailsForm form = new AdvancedGraphicalEditPropertyDetailsForm();
            form.SourceProperties.Add(new System.Collections.Generic.KeyValuePair<AEDMLElement, AEDMLElement>(width, (AEDMLElement)width.DeepClone()));
            form.Show();
            MoleculeRenderControl molecule = Find<MoleculeRenderControl>(form, "oMoleculeRenderControl");
            Click(molecule, molecule.Atoms.Single().Location);
            EntryFieldControl id = Find<EntryFieldGroupControl>(form, "oEntryFieldTest").EntryFieldGroups.Single().EntryFields.Single(f => f.ID == "ID");
            ComboBox value = Find<ComboBox>(id, "cbxValue");
            // Focus makes the combo box the active control, as when a user types in it.
            value.Focus();
            value.Text = "Depth";

            // As the message loop hands the key on: the form's dialog keys first, then, if they leave it, ZALDETIA.EDMLDesigner.Controls's KeyDown.
            Message enter = Message.Create(value.Handle, 0x100, (System.IntPtr)Keys.Enter, System.IntPtr.Zero);
            if (!value.PreProcessMessage(ref enter))
                Raise(value, "OnKeyDown", new KeyEventArgs(Keys.Enter));

            // The key must not have closed the form, yet the edit still reaches the clone.
            Assert.Equal(DialogResult.None, form.DialogResult);
            Assert.Equal("Depth", ((AProperty)form.SourceProperties.Single().Value).ID);
            form.Dispose();
        }

        [Fact]
        public void AConnectionPointsCoordinatesAreReadByTheGeneratedCodeAsEntered()
        {
            // The thread's culture is saved here and restored in finally, so the culture set below
            // cannot leak into other tests on the same thread.
            System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            try
            {
                // A decimal-comma machine: the boxes take the machine's decimal comma, as ZALDETIA.EDMLDesigner.Controls's own number boxes do.
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                AddConnectionPointForm form = new AddConnectionPointForm { NewConnectionPointType = AddConnectionPointControl.NewConnectionPointTypes.AnchorConnectionPoint };
                form.Show();
                // Declared as null first so that the lambda can call itself. For each control it
                // yields that control's own TextBoxes first, then those of each child in order,
                // recursively.
                System.Func<Control, System.Collections.Generic.IEnumerable<TextBox>> boxes = null;
                boxes = c => c.Controls.OfType<TextBox>().Concat(c.Controls.Cast<Control>().SelectMany(child => boxes(child)));
                TextBox[] entry = boxes(form).ToArray();
                // The test takes the second and third boxes in this order as the X and Y fields.
                entry[1].Text = "1,5";
                entry[2].Text = "36,25";

                // ZALDETIA.EDMLCore's StaticValue writes the point into the PK's code.
                AnchorConnectionPoint point = Assert.IsType<AnchorConnectionPoint>(form.NewConnectionPoint);
                // The generated expressions carry floats, so the comma text must arrive as 1.5f
                // and 36.25f.
                Assert.Equal(1.5f, ((System.CodeDom.CodePrimitiveExpression)point.Point.X.GenerateExpression()).Value);
                Assert.Equal(36.25f, ((System.CodeDom.CodePrimitiveExpression)point.Point.Y.GenerateExpression()).Value);
                form.Dispose();
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void AStaticValueTakesThePresetAngleChosenByItsName()
        {
            // The StaticValue itself is the element being edited, so the Value field belongs to
            // it.
            StaticValue angle = new StaticValue("0", "Double");
            AdvancedGraphicalEditPropertyDetailsForm form = new AdvancedGraphicalEditPropertyDetailsForm();
            form.SourceProperties.Add(new System.Collections.Generic.KeyValuePair<AEDMLElement, AEDMLElement>(angle, (AEDMLElement)angle.DeepClone()));
            form.Show();
            MoleculeRenderControl molecule = Find<MoleculeRenderControl>(form, "oMoleculeRenderControl");
            Click(molecule, molecule.Atoms.Single().Location);

            EntryFieldControl value = Find<EntryFieldGroupControl>(form, "oEntryFieldTest").EntryFieldGroups.Single().EntryFields.Single(f => f.ID == "Value");
            ComboBox box = Find<ComboBox>(value, "cbxValue");
            // Index 1 is expected to be the preset shown as "Up Vector", whose stored value is π/2
            // written by the current culture's ToString.
            box.SelectedIndex = 1;
            Raise(box, "OnKeyDown", new KeyEventArgs(Keys.Enter));

            Assert.Equal("Up Vector", box.Text);
            Assert.Equal((System.Math.PI / 2).ToString(), ((StaticValue)form.SourceProperties.Single().Value).Value);
            // Typed text replaces the preset and is stored as entered.
            box.Text = "2.5";
            Raise(box, "OnKeyDown", new KeyEventArgs(Keys.Enter));
            Assert.Equal("2.5", ((StaticValue)form.SourceProperties.Single().Value).Value);
            form.Dispose();
        }

        [Fact]
        public void AChildModelTakesTheModelAndIDChosenInItsForm()
        {
            // Jamb's BackendID of 2 is what the child is expected to copy into ModelBackendID once
            // jamb is chosen.
            SimpleModel sill = new SimpleModel { ID = "Sill", BackendID = 1 };
            SimpleModel jamb = new SimpleModel { ID = "Jamb", BackendID = 2 };
            ComplexModelChildModelDetail child = new ComplexModelChildModelDetail { Model = sill, ModelID = "Sill", ChildID = "SillModel" };
            EditComplexModelChildModelDetailForm form = new EditComplexModelChildModelDetailForm();
            form.ModelOptions.Add(sill);
            form.ModelOptions.Add(jamb);
            // The options are added before the detail is set, so the list can preselect the
            // detail's current model.
            form.SourceModelDetail = child;
            form.Show();

            // The list control's inner ListBox holds the SimpleModel objects themselves, so the
            // selection is checked by reference.
            ListBox models = Find<ModelItemListControl>(form, "oModelListControl").Controls.OfType<ListBox>().Single();
            Assert.Same(sill, models.SelectedItem);
            // Changing the selection and the child ID text updates the detail directly, with no OK
            // button; the asserts read child straight afterwards.
            models.SelectedItem = jamb;
            Find<TextBox>(form, "tbxChildID").Text = "JambModel";

            Assert.Same(jamb, child.Model);
            Assert.Equal("Jamb", child.ModelID);
            Assert.Equal(2, child.ModelBackendID);
            Assert.Equal("JambModel", child.ChildID);
            form.Dispose();
        }

        [Fact]
        public void AChildWithNoAngleDoesNotTakeTheAngleOfTheChildShownBeforeIt()
        {
            SimpleModel sill = new SimpleModel { ID = "Sill", BackendID = 1 };
            ComplexModelChildModelDetail turned = new ComplexModelChildModelDetail { Model = sill, ModelID = "Sill", ChildID = "Turned", RotationalAngle = new StaticValue("90", "Double") };
            ComplexModelChildModelDetail plain = new ComplexModelChildModelDetail { Model = sill, ModelID = "Sill", ChildID = "Plain" };
            EditComplexModelChildModelDetailForm form = new EditComplexModelChildModelDetailForm();
            form.ModelOptions.Add(sill);
            form.SourceModelDetail = turned;
            form.Show();
            TextBox angle = Find<TextBox>(form, "tbxRotationalAngle");
            Assert.Equal("90", angle.Text);

            // Switches the detail while the angle box still shows 90, then raises Validated as
            // leaving the box would. The stale text must not be written into the newly shown
            // child.
            form.SourceModelDetail = plain;
            Raise(angle, "OnValidated", System.EventArgs.Empty);

            Assert.Equal("", angle.Text);
            // RotationalAngle may stay null, and the null-conditional lets that pass as well as
            // any value other than 90.
            Assert.NotEqual("90", (plain.RotationalAngle as StaticValue)?.Value);
            form.Dispose();
        }

        [Fact]
        public void AComponentSelectedInTheListStaysListedAndSelected()
        {
            var model = new SimpleModel { ID = "Sash" };
            var first = new StartPointEndPointLineComponent { ID = "Line 1" };
            var second = new StartPointEndPointLineComponent { ID = "Line 2" };
            model.Components.Add(first);
            model.Components.Add(second);
            // The control is never shown; setting SourceModel alone fills its child controls.
            var control = new ModelControl { SourceModel = model };
            ListBox list = Find<ListBox>(control, "lbComponents");

            // Selecting in the list must keep both components listed in their original order and
            // pass only the selected one to SelectedComponents.
            list.SelectedItem = second;

            Assert.Equal(new object[] { first, second }, list.Items.Cast<object>());
            Assert.Same(second, list.SelectedItem);
            Assert.Equal(new[] { second }, control.SelectedComponents);
        }

        [Fact]
        public void ASingleSelectConnectionPointListCanBeCleared()
        {
            var list = new ConnectionPointListControl();
            var hinge = new GenericConnectionPoint("Hinge", new ZALDETIA.EDMLCore.Elements.Point.TwoDimensionalPoint());
            var latch = new GenericConnectionPoint("Latch", new ZALDETIA.EDMLCore.Elements.Point.TwoDimensionalPoint());
            list.AddItems(new AConnectionPoint[] { hinge, latch });
            // true marks hinge as selected, so the list then reports only hinge.
            list.SetSelection(hinge, true);
            Assert.Equal(new AConnectionPoint[] { hinge }, list.GetSelectedPoints());

            // ClearSelection must empty the selection that SetSelection made.
            list.ClearSelection();

            Assert.Empty(list.GetSelectedPoints());
        }

        [Fact]
        public void AModelIsShownWithItsComponentsAndConnectionPointsAndAsAComplexModelsChild()
        {
            var model = new SimpleModel { ID = "Sash" };
            var line = new StartPointEndPointLineComponent { ID = "Line 1" };
            model.Components.Add(line);
            model.ConnectionPoints.Add(new GenericConnectionPoint("Hinge", new ZALDETIA.EDMLCore.Elements.Point.TwoDimensionalPoint()));

            var control = new ModelControl { SourceModel = model };

            Assert.Equal("Sash", Find<TextBox>(control, "tbxID").Text);
            Assert.Equal(new object[] { line }, Find<ListBox>(control, "lbComponents").Items.Cast<object>());
            // The connection point list shows each point in an lblID label; with one point there
            // is exactly one such label.
            Assert.Equal("Hinge", Find<ConnectionPointListControl>(control, "oConnectionPointList").Controls.Find("lblID", true).Single().Text);

            // A child detail that references the model shows the model's ID, not its ChildID, in
            // lblModelID.
            var children = new ComplexModelChildModelDetailItemListControl();
            children.SourceItems.Add(new ComplexModelChildModelDetail { ChildID = "Left", Model = model });
            Assert.Equal("Sash", children.Controls.Find("lblModelID", true).Single().Text);
        }
    }
}
