/*
 * Saves and restores the color as XML through ModelData; LoadSerialization fills this existing
 * instance instead of returning a new one.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class CustomColor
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
