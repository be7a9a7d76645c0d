/*
 * Serializes the grid to XML and loads it back through ModelData's ToXml and FromXml, passing the
 * grid itself.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class AssessmentGrid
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
