/*
 * Drives the DXF import dialog and the import control through their own controls, found by name,
 * to check which EDML components a DXF drawing becomes. Drawings are written as text to temp .dxf
 * files. Import shows the form, lets a test set options, types the paths joined by semicolons, and
 * clicks Import. It then pumps messages until the dialog result is OK or 20 seconds have passed.
 * The tests check ImportedModels, which holds one item per file, for the types, IDs and static
 * coordinates of its components.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using ZALDETIA.EDMLCore.Elements.Value;
using Xunit;

namespace ZALDETIA.EDMLDesigner.Controls.Tests
{
    public class DXFImportTests
    {
        /// <summary>
        /// DXF group codes alternate with their values: 10/20 are a start or centre X/Y, 11/21 an
        /// end X/Y, 40 a radius, and 50/51 the start and end angles. The lines run from (0,0) to
        /// (10,0) and from (10,0) to (10,5), and the arc is centred at (5,5) with radius 2, from 0
        /// to 90 degrees.
        /// </summary>
        private const string TwoLinesAndArc =
            "0\nSECTION\n2\nENTITIES\n" +
            "0\nLINE\n8\n0\n10\n0\n20\n0\n11\n10\n21\n0\n" +
            "0\nLINE\n8\n0\n10\n10\n20\n0\n11\n10\n21\n5\n" +
            "0\nARC\n8\n0\n10\n5\n20\n5\n40\n2\n50\n0\n51\n90\n" +
            "0\nENDSEC\n0\nEOF\n";

        private static string WriteDXF(string content)
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".dxf");
            File.WriteAllText(path, content);
            return path;
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // Find searches nested controls too, and Single throws unless exactly one control has
            // the name.
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>Types the files into the dialog, presses Import and waits for the dialog to close.</summary>
        private static ImportForm Import(Action<ImportForm> setOptions, params string[] files)
        {
            var form = new ImportForm();
            // The form is shown so that its controls exist and its Load has run before any options
            // are set.
            form.Show();
            setOptions?.Invoke(form);
            Find<TextBox>(form, "tbxDXFPath").Text = string.Join(";", files);
            Find<Button>(form, "btnImport").PerformClick();
            DateTime end = DateTime.Now.AddSeconds(20);
            // An import error's message box, which would wait for a click, is closed.
            MessageBoxCloser.Run(() =>
            {
                // The 20-second limit turns an import that never finishes into a failed
                // DialogResult assertion instead of a hang; DoEvents lets queued messages run
                // while the loop waits.
                while (form.DialogResult != DialogResult.OK && DateTime.Now < end)
                    Application.DoEvents();
            });
            return form;
        }

        [Fact]
        public void ImportFormReadsEachDXFFileIntoNumberedComponents()
        {
            string path = WriteDXF(TwoLinesAndArc);
            ImportForm form = Import(null, path);

            Assert.Equal(DialogResult.OK, form.DialogResult);
            DXFImportItem item = Assert.Single(form.ImportedModels);
            Assert.Equal(path, item.FileName);
            Assert.Equal(new[] { "Line 1", "Line 2", "Arc 1" }, item.LoadedComponents.Select(c => c.ID));
            var second = Assert.IsType<StartPointEndPointLineComponent>(item.LoadedComponents[1]);
            // The second LINE starts at (10,0) and ends at (10,5).
            Assert.Equal("10", ((StaticValue)second.StartPoint.X).Value);
            Assert.Equal("5", ((StaticValue)second.EndPoint.Y).Value);
            // The ARC entity becomes a radius component.
            Assert.IsType<BrabeRenRadiusStartEndRadiusComponentRadiusComponent>(item.LoadedComponents[2]);
        }

        [Fact]
        public void LinkedLengthAngleImportAnchorsTheFirstLineAtTheOriginAndChainsTheRest()
        {
            // Removing the ARC entity leaves only the two lines for the linked modes.
            string path = WriteDXF(TwoLinesAndArc.Replace("0\nARC\n8\n0\n10\n5\n20\n5\n40\n2\n50\n0\n51\n90\n", ""));
            ImportForm form = Import(f =>
            {
                Find<RadioButton>(f, "radLinkedLengthAngleImport").Checked = true;
                // The auto sort box is expected to be checked already.
                Assert.True(Find<CheckBox>(f, "cbxAutoSort").Checked);
            }, path);

            var components = Assert.Single(form.ImportedModels).LoadedComponents;
            // The first line starts at the origin, and the second is a LastPoint line that
            // continues from it.
            var first = Assert.IsType<StartPointLengthAngleLineComponent>(components[0]);
            Assert.Equal("0", ((StaticValue)first.StartPoint.X).Value);
            Assert.IsType<LastPointLengthAngleLineComponent>(components[1]);
        }

        [Fact]
        public void LinkedEndPointImportStartsEachLineAtTheLastEndPoint()
        {
            string path = WriteDXF(TwoLinesAndArc.Replace("0\nARC\n8\n0\n10\n5\n20\n5\n40\n2\n50\n0\n51\n90\n", ""));
            ImportForm form = Import(f => Find<RadioButton>(f, "radLineLinkedEndPointImport").Checked = true, path);

            Assert.Equal(DialogResult.OK, form.DialogResult);
            var components = Assert.Single(form.ImportedModels).LoadedComponents;
            Assert.Equal(new[] { "Line 1", "Line 2" }, components.Select(c => c.ID));
            var first = Assert.IsType<StartPointEndPointLineComponent>(components[0]);
            var second = Assert.IsType<StartPointEndPointLineComponent>(components[1]);
            // The second line's start repeats the first line's end, which is (10,0) in this
            // drawing.
            Assert.Equal(((StaticValue)first.EndPoint.X).Value, ((StaticValue)second.StartPoint.X).Value);
            Assert.Equal(((StaticValue)first.EndPoint.Y).Value, ((StaticValue)second.StartPoint.Y).Value);
        }

        [Fact]
        public void AMissingFileLeavesImportDisabledAndAnEmptyDrawingImportsNoComponents()
        {
            var form = new ImportForm();
            form.Show();
            Find<TextBox>(form, "tbxDXFPath").Text = Path.Combine(Path.GetTempPath(), "no-such-drawing.dxf");
            // Import stays disabled while the typed path names no existing file.
            Assert.False(Find<Button>(form, "btnImport").Enabled);
            form.Close();

            string empty = WriteDXF("0\nSECTION\n2\nENTITIES\n0\nENDSEC\n0\nEOF\n");
            // A drawing whose ENTITIES section is empty still gives one imported item, with no
            // components.
            Assert.Empty(Assert.Single(Import(null, empty).ImportedModels).LoadedComponents);
        }

        [Fact]
        public void CancelClosesTheImportDialogWithNoModels()
        {
            var form = new ImportForm();
            form.Show();
            Find<Button>(form, "btnCancel").PerformClick();
            Assert.Equal(DialogResult.Cancel, form.DialogResult);
            // Cancel leaves ImportedModels null, not an empty list.
            Assert.Null(form.ImportedModels);
        }

        [Fact]
        public void TurningAutoSortOffRaisesAutoSortChanged()
        {
            var control = new DXFImportControl();
            int raised = 0;
            control.AutoSortChanged += (s, e) => raised++;
            CheckBox autoSort = Find<CheckBox>(control, "cbxAutoSort");
            // Flipping the box from whatever state it starts in must raise the event exactly once.
            autoSort.Checked = !autoSort.Checked;
            Assert.Equal(1, raised);
        }
    }
}
