using System;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class RoomQuestionTypesTests
    {
        [Fact]
        public void EachQuestionTypeIsListedAtTheIndexSavedAsItsCode()
        {
            // The screen as its designer lays it out; Initialize fills the type list, then reads
            // the questions from SQL Server, which is not here.
            var form = (FormRoomQuestions)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(FormRoomQuestions));
            typeof(Form).GetConstructor(Type.EmptyTypes).Invoke(form, null);
            typeof(FormRoomQuestions).GetMethod("InitializeComponent", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null);
            using (form)
            {
                Assert.ThrowsAny<Exception>(() => typeof(FormRoomQuestions).GetMethod("Initialize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { 0 }));
                var types = ((ComboBox)form.Controls.Find("cboQType", true)[0]).Items;
                for (int i = 0; i < types.Count; i++)
                    Assert.Equal(i, (int)(QuestionTypes)types[i]);
                Assert.Equal(QuestionTypes.FreeText, (QuestionTypes)types[2]);
            }
        }
    }
}
