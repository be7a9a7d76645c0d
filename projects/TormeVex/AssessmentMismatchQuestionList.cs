/*
 * A list of assessment mismatch questions that serializes itself to XML and loads back from it
 * through ModelData, passing the whole list.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class AssessmentMismatchQuestionList : List<AssessmentMismatchQuestion>
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

    }
}
