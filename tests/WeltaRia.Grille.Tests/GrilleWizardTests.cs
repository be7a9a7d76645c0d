/*
 * Tests the grille wizard's user interface with test doubles that count initialisations, layouts
 * and change notifications. GrilleWizardQuestionControlB builds a PropControl of rows for one
 * step's window and glass pane. Picking a grille type or pattern sets it on the window and adds
 * rows for its visible questions. The helpers find an editor by its PropAttributeItem tag and
 * drive it, committing typed text by raising the protected OnLeave or OnKeyDown through
 * reflection. The last test drives GrilleWizard.DoGrilles, whose form runs modally, by clicking
 * buttons from a timer.
 */
using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WeltaRia;
using WeltaRia.Grille;
using ZALDETIA.Controls.PropControl;
using Xunit;

namespace WeltaRia.Grille.Tests
{
    public class GrilleWizardTests
    {
        /// <summary>
        /// Counts each change hook so a test can check that one pick fires exactly one.
        /// </summary>
        private class TestWindow : AWindow
        {
            public int AppChanges, PatternChanges;
            public override void GrilleAppChange() { AppChanges++; }
            public override void GrillePatternChange() { PatternChanges++; }
        }

        private class TestApp : AGrilleApp
        {
            public int Initialized;
            public override void Initialize() { Initialized++; }
        }

        private class TestPattern : AGrillePattern
        {
            public int Initialized, Layouts;
            public override void Initialize() { Initialized++; }
            public override void ApplyLayout() { Layouts++; }
        }

        private class TestGroup : AWindowGroup
        {
            public override ArrayList GetPrimeContainers() { return new ArrayList { new object() }; }
        }

        private class Engine : AGrilleEngine { }

        /// <summary>
        /// Builds a question with one answer per given name; it is visible unless set otherwise.
        /// </summary>
        private static Question Ask(string name, QuestionTypes type, params string[] answers)
        {
            Question q = new Question { DisplayName = name, QuestionType = type };
            foreach (string answer in answers)
                q.Answers.Add(new Answer { DisplayName = answer });
            return q;
        }

        /// <summary>
        /// Two glass panes, and three apps of which Hidden is invisible. Colonial has a numeric, a
        /// pick-list and a text question, plus the invisible Secret. The one pattern, Standard,
        /// asks a numeric question.
        /// </summary>
        private static TestWindow Window()
        {
            TestWindow window = new TestWindow();
            window.glass.Add(new Glass());
            window.glass.Add(new Glass());
            TestApp colonial = new TestApp { DisplayName = "Colonial", GAI = 1 };
            colonial.Questions.Add(Ask("Bar Width", QuestionTypes.Numeric));
            colonial.Questions.Add(Ask("Profile", QuestionTypes.PickList, "Flat", "Contour"));
            colonial.Questions.Add(Ask("Note", QuestionTypes.TextBox));
            colonial.Questions.Add(new Question { DisplayName = "Secret", QuestionType = QuestionTypes.TextBox, Visible = false });
            window.AllGrilleApps.Add(colonial);
            window.AllGrilleApps.Add(new TestApp { DisplayName = "Prairie", GAI = 2 });
            window.AllGrilleApps.Add(new TestApp { DisplayName = "Hidden", GAI = 3, Visible = false });
            TestPattern standard = new TestPattern { DisplayName = "Standard", GPI = 5 };
            standard.Questions.Add(Ask("Bars High", QuestionTypes.Numeric));
            window.AllGrillePatterns.Add(standard);
            return window;
        }

        private static PropAttributeItem[] Rows(PropControl props)
        {
            // Only controls tagged with a PropAttributeItem count as rows, in the PropControl's
            // own order; labels and the like are skipped.
            return props.Controls.Cast<Control>().Select(c => c.Tag).OfType<PropAttributeItem>().ToArray();
        }

        private static Control Editor(PropControl props, string name)
        {
            // Single throws if no editor, or more than one, has the name.
            return props.Controls.Cast<Control>().Single(c => c.Tag is PropAttributeItem && ((PropAttributeItem)c.Tag).Name == name);
        }

        private static void Pick(PropControl props, string name, string value)
        {
            ComboBox combo = (ComboBox)Editor(props, name);
            combo.SelectedIndex = combo.Items.IndexOf(value);
        }

        private static void Type(PropControl props, string name, string value)
        {
            TextBox text = (TextBox)Editor(props, name);
            text.Text = value;
            // Setting the text alone does not commit it; raising Leave does, without needing real
            // focus.
            typeof(Control).GetMethod("OnLeave", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(text, new object[] { EventArgs.Empty });
        }

        [Fact]
        public void QuestionsOfTheChosenApplicationAndPatternAreAskedAndTracked()
        {
            TestWindow window = Window();
            TestApp colonial = (TestApp)window.AllGrilleApps[0];
            TestPattern standard = (TestPattern)window.AllGrillePatterns[0];
            GrilleWizardQuestionControlB control = new GrilleWizardQuestionControlB();
            int changes = 0;
            control.PropertyChanged += () => changes++;
            // The step is for the second pane, and the header shows it numbered from 1.
            control.Initialize(new Step(window, window.glass[1]));
            control.Update();
            PropControl props = control.Controls.OfType<PropControl>().Single();

            Assert.Contains(props.Controls.Cast<Control>(), c => c.Text == "Grilles - Glass Number 2");
            Assert.Equal(new[] { "Grille Type", "Grille Pattern" }, Rows(props).Select(r => r.Name));
            PropAttributeItem type = Rows(props)[0];
            Assert.Equal("None", type.Value);
            // Nothing is picked at first, and the invisible Hidden app is left out of the choices.
            Assert.Equal(new[] { "Colonial", "Prairie" }, type.Values);

            // One pick sets the window's app, initialises it once, and fires one app change and
            // one PropertyChanged. Its visible questions then appear after Grille Type, and Secret
            // does not.
            Pick(props, "Grille Type", "Colonial");
            Assert.Same(colonial, window.Grilleapp);
            Assert.Equal(1, colonial.Initialized);
            Assert.Equal(1, window.AppChanges);
            Assert.Equal(1, changes);
            Assert.Equal(new[] { "Grille Type", "Bar Width", "Profile", "Note", "Grille Pattern" }, Rows(props).Select(r => r.Name));

            // "1 1/2" is read as 1.5. Unreadable text such as "wide" keeps 1.5 but still raises a
            // property change.
            Type(props, "Bar Width", "1 1/2");
            Assert.Equal(1.5f, colonial.Questions[0].CurrentFloatValue);
            Assert.Equal(2, changes);
            Type(props, "Bar Width", "wide");
            Assert.Equal(1.5f, colonial.Questions[0].CurrentFloatValue);
            Assert.Equal(3, changes);
            Pick(props, "Profile", "Contour");
            Assert.Equal("Contour", colonial.Questions[1].CurrentAnswer.DisplayName);
            // A text question's row takes free text, not a number.
            Assert.Equal(PropAttributeType.Edit, Rows(props).Single(r => r.Name == "Note").Type);
            Type(props, "Note", "arched");
            Assert.Equal("arched", colonial.Questions[2].CurrentStringValue);
            // No layout is applied before a pattern is chosen.
            Assert.Equal(0, standard.Layouts);

            Pick(props, "Grille Pattern", "Standard");
            Assert.Same(standard, window.Grillepattern);
            Assert.Equal(1, window.PatternChanges);
            // Each pane holds its own copy of the pattern's questions.
            Assert.NotSame(window.glass[0].Questions[0], window.glass[1].Questions[0]);
            Assert.Equal("Bars High", Rows(props).Last().Name);

            // "2' 6" is 2 feet 6 inches, 30. Only the second pane's answer changes, and the first
            // keeps -1. Typing the same value again applies no layout and raises no change.
            Type(props, "Bars High", "2' 6");
            Assert.Equal(30f, window.glass[1].Questions[0].CurrentFloatValue);
            Assert.Equal(-1f, window.glass[0].Questions[0].CurrentFloatValue);
            Assert.Equal(1, standard.Layouts);
            int before = changes;
            Type(props, "Bars High", "30");
            Assert.Equal(1, standard.Layouts);
            Assert.Equal(before, changes);
        }

        [Fact]
        public void EnterOnAQuestionGoesOnToTheNextQuestion()
        {
            TestWindow window = Window();
            GrilleWizardQuestionControlB control = new GrilleWizardQuestionControlB();
            control.PropertyChanged += () => { };
            control.Initialize(new Step(window, window.glass[1]));
            control.Update();
            PropControl props = control.Controls.OfType<PropControl>().Single();
            Pick(props, "Grille Type", "Colonial");
            using (Form form = new Form())
            {
                form.Controls.Add(control);
                // The form is shown so focus can move. DoEvents lets the queued focus change run
                // before ActiveControl is checked.
                form.Show();
                TextBox width = (TextBox)Editor(props, "Bar Width");
                width.Select();
                width.Text = "2";
                typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(width, new object[] { new KeyEventArgs(Keys.Enter) });
                Application.DoEvents();

                Assert.Equal(2f, ((TestApp)window.AllGrilleApps[0]).Questions[0].CurrentFloatValue);
                // Enter commits 2 and moves focus to the next question's editor.
                Assert.Same(Editor(props, "Profile"), props.ActiveControl);
            }
        }

        [Fact]
        public void WizardStepsThroughThePanesAndFinishesOrCancels()
        {
            TestWindow window = Window();
            // Prairie, which has no questions, is picked before the wizard starts.
            window.Grilleapp = window.AllGrilleApps[1];
            Engine engine = new Engine();
            engine.Steps.Add(new Step(window, window.glass[0]));
            engine.Steps.Add(new Step(window, window.glass[1]));
            GrilleWizard wizard = new GrilleWizard(engine);
            AWindowGroup group = new TestGroup();
            var seen = new System.Collections.Generic.List<string>();

            // DoGrilles blocks in a modal form, and the timer ticks on the same UI thread
            // meanwhile. Each tick records the last visible form's Previous state and Next
            // caption, then clicks through the next stage. The first run ends on Next from the
            // last pane; the second ends with Cancel.
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                GrilleForm form = Application.OpenForms.OfType<GrilleForm>().LastOrDefault();
                if (form == null || !form.Visible) return;
                seen.Add(form.PreviousButton.Enabled + " " + form.NextButton.Text);
                if (seen.Count == 1) { wizard.OnBtnClick(WizardAction.Previous); wizard.OnBtnClick(WizardAction.Next); }
                else if (seen.Count == 2) { wizard.OnBtnClick(WizardAction.Align); wizard.OnBtnClick(WizardAction.Skip); }
                else if (seen.Count == 3) { wizard.OnBtnClick(WizardAction.Next); }
                else if (seen.Count == 4) { wizard.OnBtnClick(WizardAction.Previous); wizard.OnBtnClick(WizardAction.Cancel); }
            };
            timer.Start();
            Assert.True(wizard.DoGrilles(ref group));
            // Only the first pane has Previous disabled and "Next >>"; every later tick sees the
            // last pane with "Finish".
            Assert.Equal(new[] { "False Next >>", "True Finish", "True Finish" }, seen);
            // At least, not exactly, two app changes, so this does not depend on how many the skip
            // and align steps add.
            Assert.True(window.AppChanges >= 2);

            Assert.False(wizard.DoGrilles(ref group));
            // The second run's first tick already sees the last pane's state, and Cancel makes
            // DoGrilles return false.
            Assert.Equal("True Finish", seen[3]);
            timer.Stop();

            // An engine with no steps makes DoGrilles return false.
            Assert.False(new GrilleWizard(new Engine()).DoGrilles(ref group));
        }
    }
}
