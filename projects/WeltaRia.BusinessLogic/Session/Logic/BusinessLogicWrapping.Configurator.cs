using System;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicWrapping
    {
        /// <summary>A wrapping question of the mulled group at that index answered with the number or text typed, read as the backend's units.</summary>
        public void SetAnswer(AWindowGroup windowGroup, int indexMullWG, Question wrapQuestion, string value, bool displayOnly,
            ManufacturerMeasurementTypes displayMeasurementType, ManufacturerMeasurementTypes backendMeasurementType)
        {
            AVSAWrapping wrapping = windowGroup.mullWindowGroups[indexMullWG].WrappingDLL;
            float number;
            if (displayOnly)
            {
                return;
            }
            if (float.TryParse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out number))
            {
                wrapping.TrackQuestionChange(wrapQuestion, number, AnsweredBy.User);
            }
            else
            {
                wrapping.TrackQuestionChange(wrapQuestion, value, AnsweredBy.User);
            }
        }

        /// <summary>A wrapping question of the mulled group at that index answered with its answer of that ID.</summary>
        public void SetAnswer(AWindowGroup windowGroup, int indexMullWG, Question wrapQuestion, Guid answerID)
        {
            Answer answer = wrapQuestion.Answers.Find(x => x.ID == answerID);
            if (answer != null)
            {
                windowGroup.mullWindowGroups[indexMullWG].WrappingDLL.TrackQuestionChange(wrapQuestion, answer.BackendName, AnsweredBy.User);
            }
        }
    }
}
