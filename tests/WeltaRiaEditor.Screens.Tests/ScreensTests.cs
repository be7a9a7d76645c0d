using System;
using System.ComponentModel;
using System.Windows.Forms;
using WeltaRiaEditor;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class ScreensTests
    {
        [Fact]
        public void ProgressDialogRunsTheWorkAndKeepsItsResult()
        {
            FormThreadedProgressDialog dialog = null;
            dialog = new FormThreadedProgressDialog((s, e) =>
            {
                int sum = 0;
                for (int i = 1; i <= (int)e.Argument; i++) { sum += i; dialog.ReportProgress(i); }
                e.Result = sum;
            }, null);
            dialog.Arguments = 100;
            dialog.ShowDialog();
            Assert.False(dialog.WasCancelled);
            Assert.Equal(5050, dialog.Result);
        }

        [Fact]
        public void ProgressDialogCancelledByTheWorkKeepsNoResult()
        {
            FormThreadedProgressDialog dialog = null;
            dialog = new FormThreadedProgressDialog((s, e) => { dialog.ProgrammaticCancel(null); e.Result = 1; }, null);
            dialog.ShowDialog();
            Assert.True(dialog.WasCancelled);
            Assert.Null(dialog.Result);
        }

        [Fact]
        public void ValidationRefusesBlankLongAndNonNumericFields()
        {
            Assert.Equal(TemplatesLogicCore.Strings.TheNameIsRequired, Assert.Throws<Exception>(() => Validation.ValidateTxtName("")).Message);
            Assert.Contains("50", Assert.Throws<Exception>(() => Validation.ValidateTxtName(new string('a', 51))).Message);
            Validation.ValidateTxtName(new string('a', 50));
            Validation.ValidateTxtSVal(new string('a', 200));
            Assert.Throws<Exception>(() => Validation.ValidateTxtSVal(new string('a', 201)));
            Assert.Throws<Exception>(() => Validation.ValidateTxtOrder(""));
            Assert.Throws<Exception>(() => Validation.ValidateTxtOrder("2.5"));
            Validation.ValidateTxtOrder("3");
        }
    }
}
