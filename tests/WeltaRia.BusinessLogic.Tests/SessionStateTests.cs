/*
 * Checks that a session's recorded steps survive binary saving when written among other fields of
 * the session's saved state, and that they come back in order with their details.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WeltaRia.BusinessLogic.SavedState;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class SessionStateTests
    {
        [Fact]
        public void ASessionsStepsAreSavedAndReadBackInTheirOrder()
        {
            var glass = new QuestionInformation { QuestionText = "Glass", QuestionClass = QuestionClass.CommonQuestion, UniqueIdentifier = Guid.NewGuid() };
            var sections = new List<QuestionSectionInformation> { new QuestionSectionInformation { SubQuestions = new List<QuestionInformation> { glass } } };
            var tinted = new AnswerTag(new Answer { DisplayName = "Tinted", ID = Guid.NewGuid() });
            var steps = new RecordedChanges
            {
                RecordedChange.ApplyMultichoiceAnswer(sections, glass, new[] { new AnswerTag(new Answer { DisplayName = "Clear", ID = Guid.NewGuid() }), tinted }, tinted),
                RecordedChange.ApplyTextAnswer(sections, glass, "Low-E"),
                RecordedChange.FinishAndNext(),
            };

            // The session writes its steps into its own saved state, among its other fields.
            var writer = new SerializationWriter();
            // The boolean before the steps and the string after them act as markers. Reading both
            // back intact proves the steps write and read exactly their own bytes and leave the
            // stream positioned for the next field.
            writer.Write(true);
            steps.GetBinarySerialization(writer);
            writer.Write("after");
            var reader = new SerializationReader(SerializationWriter.ReturnData(writer, false));
            Assert.True(reader.ReadBoolean());
            var restored = new RecordedChanges();
            restored.LoadBinarySerialization(reader);
            Assert.Equal("after", reader.ReadString());

            Assert.Equal(new[] { RecordedActions.ApplyMultichoiceAnswer, RecordedActions.ApplyTextAnswer, RecordedActions.FinishAndNext }, restored.Select(s => s.Action).ToArray());
            // The multichoice step stores the chosen answer as its position among the offered
            // answers. Tinted is second after Clear, which gives index 1.
            Assert.Equal(1, restored[0].AnswerIndex);
            Assert.Equal("Low-E", restored[1].AnswerFreeText);
            Assert.Equal(steps.Select(s => s.DisallowRestore).ToArray(), restored.Select(s => s.DisallowRestore).ToArray());
        }
    }
}
