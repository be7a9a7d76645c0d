/*
 * Holds an opportunity's account status and ID, and converts it to and from XML through ModelData.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Opportunity
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public string AccountStatus { get; set; }

        public string ID { get; set; }


    }
}
